Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class MainWindow
    Public NumX As Integer
    Public NumY As Integer
    Public NumZ As Integer
    ''' <summary>
    ''' This has four elements, 0 to 3, so the first line may hold up to four numbers.
    ''' </summary>
    Public Dimensions(3) As Integer 'Size of temprature array: x, y and z and total
    Public DX() As Double        'Widths in each direction
    Public DY() As Double
    Public DZ() As Double
    Public XYZData(,,) As Double  'Temperature Field
    Public ViewDirection As Integer
    Public MinTemp As Integer     'Zero level temp to be shown as Blue
    Public MaxTemp As Integer     'Full scale temp to be shown as White
    Public ViewTimer As New System.Windows.Threading.DispatcherTimer
    Public slide As Integer

    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
        ViewTimer.Interval = New TimeSpan(0, 0, 0, 1, 0)                       'Every second
        AddHandler ViewTimer.Tick, AddressOf Each_Tick                        'Associate with timer tick

        ' This is set before XYRB is checked so that XYRB_Checked returns at once. At load no file
        ' has been read and Dimensions(2) is still 0.
        ViewDirection = 0
        MinTemp = 0        'blue
        MinTBox.Text = MinTemp
        MaxTemp = 20       'white
        MaxTBox.Text = MaxTemp
        XYRB.IsChecked = True

        CreateLegend()
    End Sub

    ''' <summary>
    ''' This rebuilds the slice whenever WPF renders the window, using the canvas size at that
    ''' moment. The check keeps the canvas empty before any file is opened.
    ''' </summary>
    Protected Overrides Sub OnRender(dc As DrawingContext)
        DisplayCanvas.Children.Clear()
        If XYZData IsNot Nothing AndAlso XYZData.Length > 0 Then
            DrawTempField(ViewDirection)         'Draw Boxes with temp
        End If
    End Sub

    ''' <summary>
    ''' File layout: the grid counts on the first line, then one line each of X, Y and Z widths,
    ''' then the planes.
    ''' </summary>
    Private Sub ReadData(ByVal Filename As String)
        Dim Line As String      'Input line from file
        Dim Z As Integer  'array indexes
        Dim RowTemps() As Double       'one row of temperatures

        Using sr As StreamReader = New StreamReader(Filename)
            Z = 0
            Line = sr.ReadLine()           'First line is size of data-- numx, numy, numz
            ConvertToInt(Line, Dimensions)                 'split up the x, y, z into dimensions
            ReDim DX(Dimensions(0))            'read in the x widths array
            Line = sr.ReadLine()
            ConvertToDbl(Line, DX)
            ReDim DY(Dimensions(1))           'read in the y widths array
            Line = sr.ReadLine()
            ConvertToDbl(Line, DY)
            ReDim DZ(Dimensions(2))           'read in the z width array
            Line = sr.ReadLine()
            ConvertToDbl(Line, DZ)

            ' XYZData is filled from index 1 in every dimension, and index 0 is never written. DX,
            ' DY and DZ are filled from index 0, with one spare element at the end.
            ReDim XYZData(Dimensions(0), Dimensions(1), Dimensions(2))
            ReDim RowTemps(Dimensions(0))
            ' Each plane is one skipped line followed by Dimensions(1) rows of Dimensions(0)
            ' values. Z counts planes from 1, lowest z first. Reading stops after Dimensions(2)
            ' planes, so lines after the last plane are not read.
            Do While Not sr.EndOfStream AndAlso Z < Dimensions(2)     'Each 'plane' of data read in starting with lowest z
                Z += 1
                Line = sr.ReadLine          'skip blank line
                For Y = 1 To Dimensions(1)
                    Line = sr.ReadLine          'Read Data -- y layer by zlayer
                    ConvertToDbl(Line, RowTemps)
                    For X = 1 To Dimensions(0)
                        ' RowTemps is zero-based, so column X takes value X-1 of the row.
                        XYZData(X, Y, Z) = RowTemps(X - 1)
                    Next
                Next
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' Nums is passed ByVal, but an array is a reference, so the writes land in the caller's array.
    ''' It is not resized: a token beyond its length throws IndexOutOfRangeException, and entries
    ''' past the last token keep their old values.
    ''' </summary>
    Private Sub ConvertToInt(Line As String, ByVal Nums() As Integer)
        'Convert a line in the data input file into the dimensions for size of the temp field array.
        Dim DataS() As String = Split(Line, " ")

        'TrimAll string from the dataS array so that counts of elements is correct
        Dim Count As Integer = -1
        ' Splitting on a single space leaves empty strings where spaces repeat, so this packs the
        ' non-empty tokens to the front. An all-blank line leaves Count at -1, ReDim Preserve to
        ' -1 gives an empty array, and nothing is written.
        For I = 0 To DataS.Length - 1
            If DataS(I) <> String.Empty Then
                Count += 1
                DataS(Count) = DataS(I)
            End If
        Next
        ReDim Preserve DataS(Count)

        'Convert string to integer array
        For I = 0 To DataS.Length - 1
            Nums(I) = CInt(DataS(I))
        Next
    End Sub

    ''' <summary>
    ''' Same packing as ConvertToInt. Only spaces separate values, so a tab stays inside a token and
    ''' makes CDbl fail.
    ''' </summary>
    Private Sub ConvertToDbl(Line As String, ByVal Nums() As Double)
        'Convert a line in the data input file into the data in one of the x, y, or z arrays
        'or convert temperature line into numbers
        Dim DataS() As String = Split(Line, " ")

        'TrimAll string from the dataS array so that counts of elements is correct
        Dim Count As Integer = -1
        For I = 0 To DataS.Length - 1
            If DataS(I) <> String.Empty Then
                Count += 1
                DataS(Count) = DataS(I)
            End If
        Next
        ReDim Preserve DataS(Count)

        'Convert string to double array
        For I = 0 To DataS.Length - 1
            ' CDbl parses with the current culture, so the decimal separator in the file must
            ' match the system setting.
            Nums(I) = CDbl(DataS(I))
        Next
    End Sub

    Private Sub DrawTempField(View As Integer)
        Dim X As Integer
        Dim Y As Integer
        Dim Z As Integer
        Dim TotalX As Double = 0.0
        Dim TotalY As Double = 0.0
        Dim TotalZ As Double = 0.0
        Dim rectX As Double = 0.0
        Dim rectY As Double = 0.0
        Dim CurZ As Double = 0.0
        Dim CR As Integer
        Dim CG As Integer
        Dim CB As Integer
        Dim Size As Integer
        Dim TempStep As Double

        DisplayCanvas.Children.Clear()
        If XYZData Is Nothing OrElse XYZData.Length <= 0 Then Return
        For X = 0 To Dimensions(0) - 1
            TotalX = TotalX + DX(X)
        Next
        For Y = 0 To Dimensions(1) - 1
            TotalY = TotalY + DY(Y)
        Next
        For Z = 0 To Dimensions(2) - 1
            TotalZ = TotalZ + DZ(Z)
        Next
        rectY = 0.0
        rectX = 0.0
        CurZ = 0.0
        Y = 1
        Z = 1
        X = 1
        ' Each colour step is 1/1173 of the range. Four bands of 255 steps cover 1020 steps, and
        ' 153 more reach MaxTemp. With MinTemp 0 and MaxTemp 20, a cell at 5 degC is 293 steps up,
        ' so it lands in the second band with red 38 and blue 255.
        TempStep = (MaxTemp - MinTemp) / 1173.0

        If View = 0 Then
            Z = ViewSlider.Value      'XYlayer number

            ' Size is whole pixels per width unit, taken from the smaller of the two fits so the
            ' slice fits both ways. Assigning to Integer rounds it. A canvas of 800 by 600 with
            ' widths summing to 40 in X and 20 in Y gives 20 against 30, so Size is 20. A ratio
            ' below 0.5 gives Size 0 and zero-sized cells.
            If DisplayCanvas.ActualHeight / TotalY < DisplayCanvas.ActualWidth / TotalX Then
                Size = DisplayCanvas.ActualHeight / TotalY
            Else
                Size = DisplayCanvas.ActualWidth / TotalX
            End If
            For Y = 1 To Dimensions(1)
                rectX = 0
                For X = 1 To Dimensions(0)
                    Dim Rec1 As New Shapes.Rectangle()
                    ' When MinTemp equals MaxTemp the step is zero and no division is reached.
                    ' Each cell is then black below MinTemp and white at or above it.
                    If XYZData(X, Y, Z) < MinTemp Then
                        CR = 0                                        'darkblue
                        CG = 0
                        CB = 0
                    ElseIf XYZData(X, Y, Z) < MinTemp + 255 * TempStep Then
                        CR = 0
                        CG = 0
                        CB = (XYZData(X, Y, Z) - MinTemp) / TempStep      'blue - lightblue
                    ElseIf XYZData(X, Y, Z) < MinTemp + 510 * TempStep Then
                        CR = (XYZData(X, Y, Z) - (MinTemp + 255 * TempStep)) / TempStep
                        CG = 0                                            'lightblue - purple
                        CB = 255
                    ElseIf XYZData(X, Y, Z) < MinTemp + 765 * TempStep Then
                        CR = 255
                        CG = 0                                            'purple - red            
                        CB = 255 - (XYZData(X, Y, Z) - (MinTemp + 510 * TempStep)) / TempStep
                    ElseIf XYZData(X, Y, Z) < MinTemp + 1020 * TempStep Then
                        CR = 255
                        CG = (XYZData(X, Y, Z) - (MinTemp + 765 * TempStep)) / TempStep    'red - yellow
                        CB = 0
                    ElseIf XYZData(X, Y, Z) < MaxTemp Then
                        CR = 255
                        CG = 255
                        CB = (XYZData(X, Y, Z) - (MinTemp + 1020 * TempStep)) / TempStep   'yellow - white
                    Else
                        CR = 255
                        CG = 255
                        CB = 255                                           'full scale - white
                    End If
                    Dim MyBrsh As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(CR, CG, CB))
                    Rec1.Fill = MyBrsh
                    Rec1.HorizontalAlignment = HorizontalAlignment.Left
                    Rec1.VerticalAlignment = VerticalAlignment.Center
                    ' Row Y takes its height from DY counted from the end, so the first data row
                    ' read is paired with the last width in DY.
                    Rec1.Height = CInt(Size * DY(Dimensions(1) - Y))
                    Rec1.Width = CInt(Size * DX(X - 1))
                    Canvas.SetTop(Rec1, rectY)
                    Canvas.SetLeft(Rec1, rectX)
                    DisplayCanvas.Children.Add(Rec1)
                    ' Positions advance by the same rounded sizes as the cells, so neighbouring
                    ' cells abut without gaps or overlap.
                    rectX += Rec1.Width
                Next
                rectY += CInt(Size * DY(Dimensions(1) - Y))
            Next

        ElseIf View = 1 Then
            ' Slider position 1 selects the last data row. With 10 rows, position 3 gives Y = 8.
            Y = Dimensions(1) - ViewSlider.Value + 1   'XZLayer number

            If DisplayCanvas.ActualHeight / TotalZ < DisplayCanvas.ActualWidth / TotalX Then
                Size = DisplayCanvas.ActualHeight / TotalZ
            Else
                Size = DisplayCanvas.ActualWidth / TotalX
            End If
            ' Z = 1, the first plane in the file, is drawn at the top of the canvas.
            For Z = 1 To Dimensions(2)
                rectX = 0
                For X = 1 To Dimensions(0)
                    Dim Rec1 As New Shapes.Rectangle()
                    If XYZData(X, Y, Z) < MinTemp Then
                        CR = 0                                        'darkblue
                        CG = 0
                        CB = 0
                    ElseIf XYZData(X, Y, Z) < MinTemp + 255 * TempStep Then
                        CR = 0
                        CG = 0
                        CB = (XYZData(X, Y, Z) - MinTemp) / TempStep      'blue - lightblue
                    ElseIf XYZData(X, Y, Z) < MinTemp + 510 * TempStep Then
                        CR = (XYZData(X, Y, Z) - (MinTemp + 255 * TempStep)) / TempStep
                        CG = 0                                            'lightblue - purple
                        CB = 255
                    ElseIf XYZData(X, Y, Z) < MinTemp + 765 * TempStep Then
                        CR = 255
                        CG = 0                                            'purple - red
                        CB = 255 - (XYZData(X, Y, Z) - (MinTemp + 510 * TempStep)) / TempStep
                    ElseIf XYZData(X, Y, Z) < MinTemp + 1020 * TempStep Then
                        CR = 255
                        CG = (XYZData(X, Y, Z) - (MinTemp + 765 * TempStep)) / TempStep    'red - yellow
                        CB = 0
                    ElseIf XYZData(X, Y, Z) < MaxTemp Then
                        CR = 255
                        CG = 255
                        CB = (XYZData(X, Y, Z) - (MinTemp + 1020 * TempStep)) / TempStep   'yellow - white
                    Else
                        CR = 255
                        CG = 255
                        CB = 255                                           'full scale - white
                    End If
                    Dim MyBrsh As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(CR, CG, CB))
                    Rec1.Fill = MyBrsh
                    Rec1.HorizontalAlignment = HorizontalAlignment.Left
                    Rec1.VerticalAlignment = VerticalAlignment.Center
                    Rec1.Height = CInt(Size * DZ(Z - 1))
                    Rec1.Width = CInt(Size * DX(X - 1))
                    Canvas.SetTop(Rec1, CurZ)
                    Canvas.SetLeft(Rec1, rectX)
                    DisplayCanvas.Children.Add(Rec1)
                    rectX += Rec1.Width
                Next
                CurZ += CInt(Size * DZ(Z - 1))
            Next

        ElseIf View = 2 Then
            X = ViewSlider.Value          'YZLayer number

            If DisplayCanvas.ActualHeight / TotalZ < DisplayCanvas.ActualWidth / TotalY Then
                Size = DisplayCanvas.ActualHeight / TotalZ
            Else
                Size = DisplayCanvas.ActualWidth / TotalY
            End If
            For Z = 1 To Dimensions(2)
                rectY = 0
                For Y = 1 To Dimensions(1)
                    Dim Rec1 As New Shapes.Rectangle()
                    If XYZData(X, Y, Z) < MinTemp Then
                        CR = 0                                        'darkblue
                        CG = 0
                        CB = 0
                    ElseIf XYZData(X, Y, Z) < MinTemp + 255 * TempStep Then
                        CR = 0
                        CG = 0
                        CB = (XYZData(X, Y, Z) - MinTemp) / TempStep      'blue - lightblue
                    ElseIf XYZData(X, Y, Z) < MinTemp + 510 * TempStep Then
                        CR = (XYZData(X, Y, Z) - (MinTemp + 255 * TempStep)) / TempStep
                        CG = 0                                            'lightblue - purple
                        CB = 255
                    ElseIf XYZData(X, Y, Z) < MinTemp + 765 * TempStep Then
                        CR = 255
                        CG = 0                                            'purple - red
                        CB = 255 - (XYZData(X, Y, Z) - (MinTemp + 510 * TempStep)) / TempStep
                    ElseIf XYZData(X, Y, Z) < MinTemp + 1020 * TempStep Then
                        CR = 255
                        CG = (XYZData(X, Y, Z) - (MinTemp + 765 * TempStep)) / TempStep    'red - yellow
                        CB = 0
                    ElseIf XYZData(X, Y, Z) < MaxTemp Then
                        CR = 255
                        CG = 255
                        CB = (XYZData(X, Y, Z) - (MinTemp + 1020 * TempStep)) / TempStep   'yellow - white
                    Else
                        CR = 255
                        CG = 255
                        CB = 255                                           'full scale - white
                    End If
                    Dim MyBrsh As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(CR, CG, CB))
                    Rec1.Fill = MyBrsh
                    Rec1.HorizontalAlignment = HorizontalAlignment.Left
                    Rec1.VerticalAlignment = VerticalAlignment.Center
                    Rec1.Height = CInt(Size * DZ(Z - 1))
                    Rec1.Width = CInt(Size * DY(Dimensions(1) - Y))
                    Canvas.SetTop(Rec1, CurZ)
                    ' In this view Y runs across the canvas, so rectY is the left offset.
                    Canvas.SetLeft(Rec1, rectY)
                    DisplayCanvas.Children.Add(Rec1)
                    rectY += Rec1.Width
                Next
                CurZ += CInt(Size * DZ(Z - 1))
            Next
        Else
            DisplayCanvas.Children.Clear()
        End If
    End Sub

    Private Sub XYRB_Checked(sender As Object, e As RoutedEventArgs) Handles XYRB.Checked
        If ViewDirection = 0 Then Return
        ViewDirection = 0
        ' The value is reset before the new Maximum is set, so it stays in range. ViewDirection is
        ' already set, so a change here redraws through ViewSlider_ValueChanged. The explicit draw
        ' below covers a value that was already 1, when no change event fires.
        ViewSlider.Value = 1
        ViewSlider.Maximum = Dimensions(2)
        Me.DrawTempField(ViewDirection)
        If ViewDirection = 0 Then
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "Z Layer #" & ViewSlider.Value
        ElseIf ViewDirection = 1 Then
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "Y Layer #" & ViewSlider.Value
        ElseIf ViewDirection = 2 Then
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "X Layer #" & ViewSlider.Value
        Else
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "Layer #"
        End If
    End Sub

    Private Sub XZRB_Checked(sender As Object, e As RoutedEventArgs) Handles XZRB.Checked
        If ViewDirection = 1 Then Return
        ViewDirection = 1
        ViewSlider.Value = 1
        ViewSlider.Maximum = Dimensions(1)
        Me.DrawTempField(ViewDirection)
        If ViewDirection = 0 Then
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "Z Layer #" & ViewSlider.Value
        ElseIf ViewDirection = 1 Then
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "Y Layer #" & ViewSlider.Value
        ElseIf ViewDirection = 2 Then
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "X Layer #" & ViewSlider.Value
        Else
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "Layer #"
        End If
    End Sub

    Private Sub YZRB_Checked(sender As Object, e As RoutedEventArgs) Handles YZRB.Checked
        If ViewDirection = 2 Then Return
        ViewDirection = 2
        ViewSlider.Value = 1
        ViewSlider.Maximum = Dimensions(0)
        Me.DrawTempField(ViewDirection)
        If ViewDirection = 0 Then
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "Z Layer #" & ViewSlider.Value
        ElseIf ViewDirection = 1 Then
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "Y Layer #" & ViewSlider.Value
        ElseIf ViewDirection = 2 Then
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "X Layer #" & ViewSlider.Value
        Else
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "Layer #"
        End If
    End Sub

    ''' <summary>
    ''' These checks guard calls made while LayerLabel or DisplayCanvas is still Nothing; both are
    ''' declared after the slider in the XAML.
    ''' </summary>
    Private Sub ViewSlider_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles ViewSlider.ValueChanged
        If ViewDirection = 0 Then
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "Z Layer #" & ViewSlider.Value
        ElseIf ViewDirection = 1 Then
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "Y Layer #" & ViewSlider.Value
        ElseIf ViewDirection = 2 Then
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "X Layer #" & ViewSlider.Value
        Else
            If LayerLabel IsNot Nothing Then LayerLabel.Content = "Layer #"
        End If
        If DisplayCanvas IsNot Nothing Then
            DrawTempField(ViewDirection)
        End If
    End Sub

    Private Sub MinTBox_LostFocus(sender As Object, e As RoutedEventArgs) Handles MinTBox.LostFocus
        ' A box that holds no whole number keeps the level in force and shows it again.
        Dim Level As Integer
        If Integer.TryParse(MinTBox.Text, Level) Then
            MinTemp = Level
            DrawTempField(ViewDirection)
            CreateLegend()
        Else
            MinTBox.Text = MinTemp
        End If
    End Sub

    Private Sub MaxTBox_LostFocus(sender As Object, e As RoutedEventArgs) Handles MaxTBox.LostFocus
        Dim Level As Integer
        If Integer.TryParse(MaxTBox.Text, Level) Then
            MaxTemp = Level
            DrawTempField(ViewDirection)
            CreateLegend()
        Else
            MaxTBox.Text = MaxTemp
        End If
    End Sub

    Private Sub SlideShow_Click(sender As Object, e As RoutedEventArgs) Handles SlideShow.Click
        If XYZData Is Nothing Then Return
        If XYZData.Length <= 0 Then Return
        If DisplayCanvas Is Nothing Then Return
        ViewSlider.Value = 1
        slide = 1
        ' DispatcherTimer ticks on the UI thread, so Each_Tick can set the slider directly. Each
        ' step redraws through ViewSlider_ValueChanged.
        ViewTimer.Start()
    End Sub

    Sub Each_Tick(sender As Object, e As EventArgs)
        ViewSlider.Value += 1
        slide += 1
        ' slide starts at 1 together with the slider, so the timer stops once the last layer is
        ' shown. With Maximum 5 that is four ticks after the click. A Maximum of 1, or a view with
        ' fewer layers picked during the show, stops it at the next tick.
        If slide >= ViewSlider.Maximum Then
            ViewTimer.Stop()
        End If
    End Sub

    Private Sub CreateLegend()
        Dim TempStep As Double
        Dim CR, CG, CB As Integer
        TempStep = (MaxTemp - MinTemp) / 1173.0

        ' A MaxTemp at or below MinTemp leaves the legend as it was.
        If TempStep <= 0 Then Return

        ' Dark Blue on legend
        CB = 0
        CG = 0
        CR = 0
        Dim MyBrsh As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(CR, CG, CB))
        Rect1.Fill = MyBrsh

        ' Blue - light blue
        CR = 0
        CG = 0
        ' MinTemp and TempStep cancel in every swatch formula, so the swatch colours are fixed step
        ' counts whatever the range. Rect2 to Rect5 take the field's colour at their labels'
        ' temperatures, counted from the start of their band: Rect2 gets blue 191, Rect3 red 128,
        ' Rect4 blue 128 and Rect5 green 127. Rect6 gets blue 153. Only the labels move with the
        ' range.
        CB = (MinTemp + 191 * TempStep - MinTemp) / TempStep
        Dim MyBrsh2 As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(CR, CG, CB))
        Rect2.Fill = MyBrsh2

        ' light blue - purple
        CR = (MinTemp + 383 * TempStep - (MinTemp + 255 * TempStep)) / TempStep
        CG = 0
        CB = 255
        Dim MyBrsh3 As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(CR, CG, CB))
        Rect3.Fill = MyBrsh3

        ' purple - red
        CR = 255
        CG = 0
        CB = 255 - ((MinTemp + 637 * TempStep - (MinTemp + 510 * TempStep)) / TempStep)
        Dim MyBrsh4 As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(CR, CG, CB))
        Rect4.Fill = MyBrsh4

        ' red - yellow  
        CR = 255
        CG = (MinTemp + 892 * TempStep - (MinTemp + 765 * TempStep)) / TempStep
        CB = 0
        Dim MyBrsh5 As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(CR, CG, CB))
        Rect5.Fill = MyBrsh5

        ' yellow - white
        CR = 255
        CG = 255
        CB = (MaxTemp - (MinTemp + 1020 * TempStep)) / TempStep
        Dim MyBrsh6 As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(CR, CG, CB))
        Rect6.Fill = MyBrsh6

        ' full scale - white
        CR = 255
        CG = 255
        CB = 255
        Dim MyBrsh7 As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromRgb(CR, CG, CB))
        Rect7.Fill = MyBrsh7

        Legend1.Content = Format(MinTemp, "#0.0")
        ' The labels of Rect2 to Rect5 sit at the same step counts as their swatches. With 0 to 20
        ' degC, 191 steps shows 3.3 and 1020 steps shows 17.4.
        Legend2.Content = Format(MinTemp + 191 * TempStep, "#0.0")
        Legend3.Content = Format(MinTemp + 383 * TempStep, "#0.0")
        Legend4.Content = Format(MinTemp + 637 * TempStep, "#0.0")
        Legend5.Content = Format(MinTemp + 892 * TempStep, "#0.0")
        Legend6.Content = Format(MinTemp + 1020 * TempStep, "#0.0")
        Legend7.Content = Format(MaxTemp, "#0.0")
    End Sub

    Private Sub MenuOpen_Click(sender As Object, e As RoutedEventArgs)
        ' Configure open file dialog box
        Dim dlg As Microsoft.Win32.OpenFileDialog = New Microsoft.Win32.OpenFileDialog()
        dlg.FileName = "GroundTemp" ' Default file name
        dlg.DefaultExt = ".dat" ' Default file extension

        ' Show open file dialog box
        Dim result? As Boolean = dlg.ShowDialog()

        ' Process open file dialog box results
        If result = True Then
            Dim filename As String = dlg.FileName      ' Get name of selected file
            ReadData(filename)                                                'Read data into arrays
            ' The slider and the drawing follow the view that is selected: Z layers for XY, Y layers
            ' for XZ and X layers for YZ.
            ViewSlider.Maximum = Dimensions(2 - ViewDirection)
            ViewSlider_ValueChanged(ViewSlider, Nothing)
        End If
    End Sub

    Private Sub MenuExit_Click(sender As Object, e As RoutedEventArgs)
        Me.Close()
    End Sub
End Class
