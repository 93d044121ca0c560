/*
 * Round-trips a component file through EchangeTRNSYS: the text is written to a temp file, read
 * into inputs and pathExternalFiles, changed, written with ecrireFichier and read again. xUnit
 * builds a new instance for each test, so each test gets its own temp file, which Dispose deletes.
 */
using System;
using System.IO;
using Xunit;

namespace editor.Tests
{
    public class EchangeTRNSYSTests : IDisposable
    {
        private readonly string path = Path.GetTempFileName();

        /// <summary>
        /// Lines end in CRLF; the two input values are 10.5 and -3, and the text after "!" must not
        /// reach them.
        /// </summary>
        private const string Component =
            "! a component\r\n155 3 Solver ! [TypeNumber UnitNumber TypeName]\r\n\r\n" +
            "INPUTS\r\n1\r\n2 0 0\r\n2\r\n10.5 ! Input-1\r\n-3\r\n\r\n" +
            "PARAMETERS\r\n0\r\n4\r\n30\r\n1\r\n0\r\n2\r\n\r\n" +
            "DERIVATIVES\r\n0\r\n0\r\n\r\nEXTERNAL_FILES\r\n1\r\n\\bin\\model.exe ! Program file\r\n\r\n" +
            "SPECIAL_CARDS\r\n0\r\n\r\nCOMMENTS\r\n0";

        public void Dispose()
        {
            File.Delete(path);
        }

        [Fact]
        public void ReadsAComponentFileAndWritesBackWhatReadsTheSame()
        {
            File.WriteAllText(path, Component);
            EchangeTRNSYS echange = new EchangeTRNSYS(path);
            Assert.Equal(new[] { 10.5, -3.0 }, echange.inputs);
            Assert.Equal("\\bin\\model.exe", echange.pathExternalFiles);

            echange.inputs.Add(7.25);
            echange.ecrireFichier();
            EchangeTRNSYS again = new EchangeTRNSYS(path);
            Assert.Equal(new[] { 10.5, -3.0, 7.25 }, again.inputs);
            Assert.Equal("\\bin\\model.exe", again.pathExternalFiles);
        }

        [Fact]
        public void APathWithADriveKeepsItsDrive()
        {
            // "\\bin" occurs once in Component, so only the program path gets the drive.
            File.WriteAllText(path, Component.Replace("\\bin", "C:\\bin"));
            Assert.Equal("C:\\bin\\model.exe", new EchangeTRNSYS(path).pathExternalFiles);
        }

        [Fact]
        public void AFileCutShortIsABadFormat()
        {
            // Cutting before EXTERNAL_FILES leaves the file ending after DERIVATIVES;
            // Assert.Throws needs the exact type Exception, not a subclass.
            File.WriteAllText(path, Component.Substring(0, Component.IndexOf("EXTERNAL_FILES")));
            Exception e = Assert.Throws<Exception>(() => new EchangeTRNSYS(path));
            Assert.Equal("Bad file format", e.Message);
        }
    }
}
