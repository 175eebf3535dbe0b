' Drives a batch conversion of Shape files from a Windows Forms window. The user picks a source
' folder, either a result folder or in-place mode, a temp folder, a mode, a default PRJ and a
' NotDef rule file. The constructor points GDAL at the bundled folder and builds the target
' coordinate system once. StartTransformButton_Click reads the controls into the form fields and
' validates them, copies the source tree unless working in place, then hands everything to
' PacketProcess and calls Process for each file index. Per-file statuses are tallied and kept as
' colored ReportMsg lines, which feed a Word protocol in the result folder and a closing summary
' box before ResetMainWindow clears the form.
Imports Proj4Net

Public Class Form1
    ''' <summary>
    ''' Rules loaded by ReadNotCoordDef. It stays Nothing until a NotDef file is read without error,
    ''' and StartTransformButton_Click treats Nothing as "no rule given" in the modes that assign a
    ''' default system.
    ''' </summary>
    Dim NotCoordFolders As List(Of NotCoordFolderClass)
    ''' <summary>
    ''' SrcPath, ResPath and TmpPath are set only in StartTransformButton_Click, from the trimmed
    ''' text boxes, so they hold the values of the last run.
    ''' </summary>
    Dim SrcPath As String
    Dim ResPath As String
    Dim TmpPath As String

    ''' <summary>
    ''' Snapshot of the checkbox, the combo box and the default-system text taken when a run starts;
    ''' the report and the PacketProcess call use these fields, not the live controls.
    ''' </summary>
    Dim TransOnSite As Boolean
    Dim TransType As TransTypeCode
    Dim DefaultCoordinate As String
    ''' <summary>
    ''' Proj.4 definition of the target geographic system; the constructor parses it once into
    ''' TargetCoordRef.
    ''' </summary>
    Dim TargetProj4Def As String = "+proj=longlat +a=6378136.5 +b=6356751.757955603 +towgs84=0.013,-0.092,-0.03,-0.001738,0.003559,-0.004263,0.0074 +no_defs"
    ''' <summary>
    ''' WKT text handed to PacketProcess together with TargetCoordRef; the doubled quotes are Visual
    ''' Basic escapes for literal quote characters.
    ''' </summary>
    Dim TargetPRJ As String = "GEOGCS[""GCS_RUSSIA_2011"",DATUM[""D_RUSSIA_2011"",SPHEROID[""S_RUSSIA_2011"", 6378136.5,298.2564151]], PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]]"

    Dim TargetCoordRef As CoordinateReferenceSystem

    ''' <summary>
    ''' Validation messages gathered by AddErr; cleared before each validation pass in
    ''' StartTransformButton_Click.
    ''' </summary>
    Dim ErrTxt As String

    ''' <summary>
    ''' The values match TransTypeComboBox indexes 0, 1 and 2, and StartTransformButton_Click maps
    ''' the index to this code.
    ''' </summary>
    Public Enum TransTypeCode
        OnlyTrans = 0
        TransAndDefault = 1
        OnlyDefault = 2
    End Enum

    Public Sub New()

        ' Initialized when the class is instantiated.
        InitializeComponent()
        ' The environment is set in the constructor, before any run can start, so GDAL code used
        ' later sees GDAL_DATA and the extended PATH.
        ResetGdalEnv(Application.StartupPath & "\GDAL")
        NotCoordFolders = Nothing


        Dim fac As New CoordinateReferenceSystemFactory
        ' "0" is passed as the system's name; all parameters come from TargetProj4Def.
        TargetCoordRef = fac.CreateFromParameters("0", TargetProj4Def)
        fac = Nothing


        Call ResetMainWindow()

    End Sub
    ''' <summary>
    ''' Returns the form to its idle state, both at construction and after every run, including a
    ''' run that finds nothing to process. It clears the source, result and default-system fields,
    ''' but keeps a non-empty temp path, and it leaves NotCoordDefTextBox and NotCoordFolders
    ''' untouched, so a loaded rule survives between runs.
    ''' </summary>
    Private Sub ResetMainWindow()

        If Trim(TmpPathTextBox.Text) = "" Then
            TmpPathTextBox.Text = Application.StartupPath & "\Tmp" ' что-то временное (пока)
        End If

        Wait_TextBox.Visible = False ' скрыть текст ожидания

        ' Changing SelectedIndex raises TransTypeComboBox_SelectedIndexChanged, which sets the
        ' group box visibility for mode 0.
        TransTypeComboBox.SelectedIndex = 0 'тип трансформации по умолчанию 
        DefaultCoordinatePathTextBox.Text = "" ' путь к файлу координат
        DefaultCoordinateTextBox.Text = "" ' Система координат по умолчанию
        DefaultCoordinateGroupBox.Visible = False ' скрываем GroupBox задающий систему координат по умолчанию

        SrcPathTextBox.Text = "" 'путь к исходным данным
        ' Unchecking raises TransOnSiteCheckBox_CheckedChanged only if the box was checked; the
        ' result group is made visible below either way.
        TransOnSiteCheckBox.Checked = False  ' просчитываем результат на месте

        TransTypeComboBox.SelectedIndex = 0
        ResPathTextBox.Text = "" ' папка с результирующими данными
        ResPathGroupBox.Visible = True


        ComponentProgressBar.Visible = False


        StartTransformButton.Visible = True
        DO_Label.Visible = False

    End Sub

    ''' <summary>
    ''' Lets the user pick a NotDef rule file, starting in the Coordinates folder next to the
    ''' program when that folder exists.
    ''' </summary>
    Private Sub FindNotCoordDefButton_Click(sender As Object, e As EventArgs) Handles FindNotCoordDefButton.Click
        ' Поиск файла пути сбора по умолчанию

        Dim CoordFolder As String

        CoordFolder = Application.StartupPath & "\Coordinates"
        If IO.Directory.Exists(CoordFolder) Then OpenFileDialog1.InitialDirectory = CoordFolder
        OpenFileDialog1.Title = "Найти файл NotDef"
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "Правило отбора данных для присвоения координат|*.NotDef"
        OpenFileDialog1.RestoreDirectory = True
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            NotCoordDefTextBox.Text = Trim(OpenFileDialog1.FileName)


            ' ReadNotCoordDef replaces NotCoordFolders. On failure it leaves Nothing, so the
            ' cleared text box and the start validation agree that no rule is set.
            If Not ReadNotCoordDef(NotCoordDefTextBox.Text) Then
                MsgBox("Не удалось прочитать правило отбора", MsgBoxStyle.Critical)
                NotCoordDefTextBox.Text = ""
            End If

        End If


    End Sub

    ''' <summary>
    ''' Lets the user pick a PRJ file and shows the system read from it through ExtWKTsrsClass. The
    ''' text box is cleared first, so a failed read leaves it empty and the start validation rejects
    ''' it.
    ''' </summary>
    Private Sub FindDefaultFileButton_Click(sender As Object, e As EventArgs) Handles FindDefaultFileButton.Click
        ' Поиск файла PRJ
        Dim CoordFolder As String

        CoordFolder = Application.StartupPath & "\Coordinates"
        If IO.Directory.Exists(CoordFolder) Then OpenFileDialog1.InitialDirectory = CoordFolder
        OpenFileDialog1.Title = "Найти файл PRJ"
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "Система координат по умолчанию|*.prj"
        OpenFileDialog1.RestoreDirectory = True
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            DefaultCoordinatePathTextBox.Text = Trim(OpenFileDialog1.FileName)
            DefaultCoordinateTextBox.Text = ""

            Dim myWKT As New ExtWKTsrsClass

            myWKT.Init(DefaultCoordinatePathTextBox.Text, False)
            If myWKT.ErrTxt <> "" Then
                MsgBox(myWKT.ErrTxt)
            Else
                ' Ext_Value is what later becomes DefaultCoordinate and is passed to
                ' PacketProcess.
                DefaultCoordinateTextBox.Text = myWKT.Ext_Value
            End If

            ' Dispose runs whether or not the read reported an error.
            myWKT.Dispose()

        End If

    End Sub

    Private Sub FindResButton_Click(sender As Object, e As EventArgs) Handles FindResButton.Click
        ' Поиск папки с результатом

        FolderBrowserDialog1.Description = "Указать папку для записи результата трансформации"
        FolderBrowserDialog1.ShowNewFolderButton = True
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            ResPathTextBox.Text = Trim(FolderBrowserDialog1.SelectedPath)
        End If

    End Sub

    Private Sub FindSrcButton_Click(sender As Object, e As EventArgs) Handles FindSrcButton.Click
        ' Поиск папки с исходными данными

        FolderBrowserDialog1.Description = "Указать папку, содержащую исходные данные"
        ' The source must already exist, so the dialog offers no new-folder button.
        FolderBrowserDialog1.ShowNewFolderButton = False
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            SrcPathTextBox.Text = Trim(FolderBrowserDialog1.SelectedPath)
        End If

    End Sub

    Private Sub FindTmpButton_Click(sender As Object, e As EventArgs) Handles FindTmpButton.Click
        ' Поиск папки для размещения временных файлов
        FolderBrowserDialog1.Description = "Указать папку для записи временных файлов"
        FolderBrowserDialog1.ShowNewFolderButton = False
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            TmpPathTextBox.Text = Trim(FolderBrowserDialog1.SelectedPath)
        End If
    End Sub

    ''' <summary>
    ''' Every toggle clears the result path. In in-place mode the result group is hidden, because
    ''' results are then written into the source folder itself.
    ''' </summary>
    Private Sub TransOnSiteCheckBox_CheckedChanged(sender As Object, e As EventArgs) Handles TransOnSiteCheckBox.CheckedChanged

        ResPathTextBox.Text = ""

        If TransOnSiteCheckBox.Checked Then
            ResPathGroupBox.Visible = False
        Else
            ResPathGroupBox.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Shows only the inputs the chosen mode needs. Index 2 assigns a system without transforming,
    ''' so the temp folder group is hidden; only mode 1 requires a temp path at start.
    ''' </summary>
    Private Sub TransTypeComboBox_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TransTypeComboBox.SelectedIndexChanged


        Select Case TransTypeComboBox.SelectedIndex

            Case 0 ' только трансформация
                DefaultCoordinateGroupBox.Visible = False
                TmpPathGroupBox.Visible = True

            Case 1 ' Присвоение системы координат и трансформация
                DefaultCoordinateGroupBox.Visible = True
                TmpPathGroupBox.Visible = True
            Case 2
                DefaultCoordinateGroupBox.Visible = True
                TmpPathGroupBox.Visible = False


        End Select

    End Sub

    ''' <summary>
    ''' Validates the inputs, prepares the result folder, processes each file through PacketProcess,
    ''' writes the Word protocol and shows a summary. All of this runs on the UI thread, so the form
    ''' is kept current with explicit Refresh calls.
    ''' </summary>
    Private Sub StartTransformButton_Click(sender As Object, e As EventArgs) Handles StartTransformButton.Click
        ' ************** подготовка переменных 
        SrcPath = Trim(SrcPathTextBox.Text)
        ResPath = Trim(ResPathTextBox.Text)
        TmpPath = Trim(TmpPathTextBox.Text)

        TransOnSite = TransOnSiteCheckBox.Checked


        Select Case TransTypeComboBox.SelectedIndex

            Case 0 ' только трансформация
                TransType = TransTypeCode.OnlyTrans

            Case 1 ' Присвоение системы координат и трансформация
                TransType = TransTypeCode.TransAndDefault

            Case 2
                TransType = TransTypeCode.OnlyDefault

        End Select


        DefaultCoordinate = Trim(DefaultCoordinateTextBox.Text)

        ErrTxt = ""
        If SrcPath = "" Then AddErr("Не задана папка исходных данных")

        ' A result folder is required only when the work is not done in place.
        If (Not TransOnSite) And (ResPath = "") Then AddErr("Не задана папка для записи результата")


        Select Case TransType

            Case TransTypeCode.OnlyTrans
                'ничего не проверяем

            Case TransTypeCode.TransAndDefault
                ' Only TransAndDefault requires a temp folder.
                If TmpPath = "" Then AddErr("Не задана папка для записи временных файлов")

            Case TransTypeCode.OnlyDefault
                'ничего не проверяем
        End Select

        Select Case TransType


            Case TransTypeCode.TransAndDefault, TransTypeCode.OnlyDefault

                If DefaultCoordinate = "" Then AddErr("Не задана исходная система координат по умолчанию")
                ' An empty rule file still yields a non-Nothing list and passes this check.
                If NotCoordFolders Is Nothing Then AddErr("Не задано правило отбора данных для присвоения исходной системы координат")

        End Select

        ' All gathered problems are shown together, one per line, and nothing has been changed
        ' yet.
        If ErrTxt <> "" Then
            MsgBox(ErrTxt, MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        ' ************ Подготовка папки результатов

        Dim ResCatalogPath As String
        If TransOnSite Then
            ResCatalogPath = Trim(SrcPath)
        Else
            ' The result catalog takes the source folder's last name under ResPath, e.g. source
            ' C:\Src\Map1 and result C:\Out give C:\Out\Map1.
            Dim ResFolder As New IO.DirectoryInfo(SrcPath)
            ResCatalogPath = IO.Path.Combine(ResPath, ResFolder.Name)
            ' An existing folder of that name stops the run, so earlier results are never merged
            ' or overwritten.
            If IO.Directory.Exists(ResCatalogPath) Then
                MsgBox("В папке для записи результата уже есть одноименные данные", MsgBoxStyle.Exclamation)
                Exit Sub
            End If
        End If


        'если никаких ошибок нет
        ' *********************************** начинаем собственнно обработку

        StartTransformButton.Visible = False ' делаем невидимой кнопку запуска процесса, чтобы случайно не вызвали процедуру ещё раз

        Wait_TextBox.Visible = True
        DO_Label.Text = ""
        DO_Label.Visible = True

        ' Forces a repaint, since the long work below blocks the message loop.
        Me.Refresh()

        If Not TransOnSite Then 'надо сначала скопировать исходные данные
            DO_Label.Text = "Копирование данных"
            Me.Refresh()
            ' The whole source tree is copied and processing then works only on the copy, so the
            ' source folder stays unchanged.
            IO.Directory.CreateDirectory(ResCatalogPath)
            My.Computer.FileSystem.CopyDirectory(SrcPath, ResCatalogPath)
        End If

        ' PacketProcess works inside ResCatalogPath, which in in-place mode is the source folder
        ' itself.
        Dim myProcess As New PacketProcess(TransType, DefaultCoordinate, NotCoordFolders, ResCatalogPath, TmpPath, TargetCoordRef, TargetPRJ)


        ' With no files to process, the form is reset and no protocol is written.
        If myProcess.nFiles = 0 Then
            myProcess = Nothing
            GC.Collect()
            Call ResetMainWindow()
            MsgBox("А нечего обрабатывать!", MsgBoxStyle.Exclamation)
            Exit Sub

        End If

        ' Percent of files already started, e.g. file index 3 of 8 gives 3/8*100 = 37.5, rounded
        ' to 38. The last file shows 7/8, i.e. 88, so the bar does not reach 100 inside the loop.
        Dim pCent As Integer = Percent(0, myProcess.nFiles)

        ComponentProgressBar.Value = pCent
        ComponentProgressBar.Visible = True

        Dim nFiles As Integer = myProcess.nFiles
        Dim FileNoImp As Integer = 0
        Dim FileErr As Integer = 0
        Dim FileNoDef As Integer = 0
        Dim FileOnlyTrans As Integer = 0
        Dim FileScip As Integer = 0
        Dim myFileResult As PacketProcess.FileProsessStatus

        Dim myReport As New List(Of ReportMsg)

        For i As Integer = 0 To myProcess.nFiles - 1
            pCent = Percent(i, myProcess.nFiles)
            ComponentProgressBar.Value = pCent
            ' The default indexer of PacketProcess gives the text shown and reported for file i.
            DO_Label.Text = myProcess(i)
            DO_Label.Visible = True
            Me.Refresh()

            myFileResult = myProcess.Process(i)
            Select Case myFileResult

                Case PacketProcess.FileProsessStatus.NotNeeed
                    FileScip += 1
                    myReport.Add(New ReportMsg(myProcess(i) & " - не нуждается в трансформации", Color.DarkGray))

                Case PacketProcess.FileProsessStatus.ErrProcess
                    FileErr += 1
                    ' ErrTxt is read right after Process(i), so it holds the message for this
                    ' file.
                    myReport.Add(New ReportMsg(myProcess(i) & ":" & myProcess.ErrTxt, Color.Red))

                Case PacketProcess.FileProsessStatus.None
                    FileNoImp += 1
                    myReport.Add(New ReportMsg(myProcess(i) & " - не изменен", Color.DarkGray))

                Case PacketProcess.FileProsessStatus.OnlySetDefaultCoord
                    myReport.Add(New ReportMsg(myProcess(i) & " - присвоена новая система координат", Color.Brown))
                    FileNoDef += 1

                Case PacketProcess.FileProsessStatus.OnlyTransform
                    myReport.Add(New ReportMsg(myProcess(i) & " - трансформирован ", Color.Blue))
                    FileOnlyTrans += 1

                ' Counted in both tallies, so the counters together can exceed nFiles.
                Case PacketProcess.FileProsessStatus.SetDefaultCoordAndTransform
                    myReport.Add(New ReportMsg(myProcess(i) & " - новая система коорд. + трансформация", Color.Green))
                    FileNoDef += 1
                    FileOnlyTrans += 1


            End Select

            ' Each file is followed by a short pause and a forced collection before the next one
            ' starts.
            Threading.Thread.Sleep(100)
            GC.Collect()

        Next

        myProcess = Nothing
        GC.Collect()

        ' The protocol is written inside the result catalog, which in in-place mode is the source
        ' folder.
        Dim WordDoc As New WordReport(ResCatalogPath & "\Протокол трансформации.doc")

        WordDoc.Open(Aspose.Words.PaperSize.A4, Aspose.Words.Orientation.Landscape, 25.0, 10.0, -1, -1)
        WordDoc.WriteLn("Протокол трансформации Shape-файлов", Color.Black, "Center", 0.0, 0.0, 18.0, True, False, "Normal")

        WordDoc.WriteParName("Дата формирования", Color.Black, "Center", 0.0, 0.0, 12.0, True, True)
        WordDoc.WriteParValue(Today.ToShortDateString, 12.0, False, False)
        WordDoc.InsertSkip()

        WordDoc.WriteParName("Путь к исходной ЦМ", Color.Black, "Left", 0.0, 0.0, 12.0, True, True)
        WordDoc.WriteParValue(SrcPath, 12.0, False, False)

        If TransOnSite Then
            WordDoc.WriteLn("ЦМ трансформируется на месте", Color.Black, "Left", 0.0, 0.0, 12.0, False, True, "Normal")
        Else
            WordDoc.WriteParName("Путь к папке для записи результата", Color.Black, "Left", 0.0, 0.0, 12.0, True, True)
            WordDoc.WriteParValue(ResPath, 12.0, False, False)
        End If
        Dim s As String = ""
        Select Case TransType

            Case TransTypeCode.OnlyTrans
                s = "Только трансформация исходной системы координат в ГСК-2011"

            Case TransTypeCode.OnlyDefault
                s = "Только присвоение новой системы координат исходным файлам"

            Case TransTypeCode.TransAndDefault
                s = "Присвоение новой системы координат исходным файлам и трансформация исходной системы координат в ГСК-2011"


        End Select

        WordDoc.WriteParName("Заданные действия", Color.Black, "Left", 0.0, 0.0, 12.0, True, True)
        WordDoc.WriteParValue(s, 12.0, False, False)

        Select Case TransType

            Case TransTypeCode.TransAndDefault, TransTypeCode.OnlyDefault
                WordDoc.WriteParName("Система коодинат, присваемая по умолчанию", Color.Black, "Left", 0.0, 0.0, 12.0, True, True)
                WordDoc.WriteParValue(DefaultCoordinate, 12.0, False, False)

        End Select

        WordDoc.InsertSkip()

        ' Report lines appear in processing order, each in its status color.
        For Each msg As ReportMsg In myReport
            WordDoc.WriteLn(msg.Msg, msg.clr, "Left", 0.0, 0.0, 12.0, False, False, "Normal")

        Next

        WordDoc.InsertSkip()
        WordDoc.WriteParName("Общее число обработанных Shape-файлов", Color.Black, "Left", 0.0, 0.0, 12.0, True, True)
        ' Str puts a leading space before positive numbers; Trim removes it.
        WordDoc.WriteParValue(Trim(Str(nFiles)), 12.0, False, False)


        ' Only counters above zero get a line, both here and in the summary box below.
        If FileNoImp > 0 Then
            WordDoc.WriteParName("Число Shape-файлов не измененных при обработке", Color.Black, "Left", 0.0, 0.0, 12.0, True, True)
            WordDoc.WriteParValue(Trim(Str(FileNoImp)), 12.0, False, False)

        End If

        If FileErr > 0 Then
            WordDoc.WriteParName("Число Shape-файлов при обработке которых возникли ошибки", Color.Black, "Left", 0.0, 0.0, 12.0, True, True)
            WordDoc.WriteParValue(Trim(Str(FileErr)), 12.0, False, False)

        End If

        If FileNoDef > 0 Then
            WordDoc.WriteParName("Число Shape-файлов у которых изменена исходная система координат", Color.Black, "Left", 0.0, 0.0, 12.0, True, True)
            WordDoc.WriteParValue(Trim(Str(FileNoDef)), 12.0, False, False)

        End If

        If FileOnlyTrans > 0 Then
            WordDoc.WriteParName("Число Shape-файлов система координат которых была трансформирована", Color.Black, "Left", 0.0, 0.0, 12.0, True, True)
            WordDoc.WriteParValue(Trim(Str(FileOnlyTrans)), 12.0, False, False)

        End If

        If FileScip > 0 Then
            WordDoc.WriteParName("Число Shape-файлов не нуждающихся в трансформации", Color.Black, "Left", 0.0, 0.0, 12.0, True, True)
            WordDoc.WriteParValue(Trim(Str(FileScip)), 12.0, False, False)

        End If

        WordDoc.WriteParName("Путь к результирующей ЦМ", Color.Black, "Left", 0.0, 0.0, 12.0, True, True)
        WordDoc.WriteParValue(ResCatalogPath, 12.0, False, False)

        WordDoc.Close()

        ComponentProgressBar.Visible = False

        ' Repeats the counters of the protocol in a message box, ending with the path of the
        ' protocol file.
        Dim Msg_txt As String = "Папка результата : " & ResCatalogPath & vbCrLf & "Общее число обработанных Shape-файлов : " & Trim(Str(nFiles))
        If FileNoImp > 0 Then Msg_txt = Msg_txt & vbCrLf & "Число Shape-файлов не измененных при обработке : " & Trim(Str(FileNoImp))
        If FileErr > 0 Then Msg_txt = Msg_txt & vbCrLf & "Число Shape-файлов при обработке которых возникли ошибки : " & Trim(Str(FileErr))
        If FileNoDef > 0 Then Msg_txt = Msg_txt & vbCrLf & "Число Shape-файлов у которых изменена исходная система координат : " & Trim(Str(FileNoDef))
        If FileOnlyTrans > 0 Then Msg_txt = Msg_txt & vbCrLf & "Число Shape-файлов система координат которых была трансформирована : " & Trim(Str(FileOnlyTrans))
        If FileScip > 0 Then Msg_txt = Msg_txt & vbCrLf & "Число Shape-файлов не нуждающихся в трансформации : " & Trim(Str(FileScip))

        Msg_txt = Msg_txt & vbCrLf & "Протокол выполненных действий : " & ResCatalogPath & "\Протокол трансформации.doc"

        MsgBox(Msg_txt, MsgBoxStyle.Information)

        myReport = Nothing
        GC.Collect()

        Call ResetMainWindow()


    End Sub

    ''' <summary>
    ''' One line of a NotDef rule. myFile reports whether BaseName occurs, ignoring case, in the
    ''' part of FilePath after mainPath. For example, mainPath C:\Data (7 characters) and FilePath
    ''' C:\Data\Roads\a.shp leave \ROADS\A.SHP, which matches the rule ROADS. mainPath is used only
    ''' for its length, so FilePath is expected to start with it.
    ''' </summary>
    Friend Class NotCoordFolderClass
        Public BaseName As String

        Public Sub New(BaseName As String)

            Me.BaseName = Trim(BaseName)
        End Sub

        Public Function myFile(FilePath As String, mainPath As String) As Boolean
            ' файл попадает в правила сохранения исходной системы координат при присвоении новой системы координат

            Dim Fname As String
            Fname = FilePath.ToUpper
            Fname = Fname.Substring(mainPath.Length)
            Return Fname.IndexOf(BaseName.ToUpper) >= 0

        End Function

    End Class

    ''' <summary>
    ''' One protocol line with its color, collected during the file loop and written to the Word
    ''' report afterwards.
    ''' </summary>
    Friend Class ReportMsg
        Public Msg As String
        Public clr As Color

        Public Sub New(msg As String, clr As Color)

            Me.Msg = Trim(msg)
            Me.clr = clr
        End Sub

    End Class

    ''' <summary>
    ''' Appends a message to ErrTxt, separating messages with a line break so MsgBox shows one per
    ''' line.
    ''' </summary>
    Private Sub AddErr(Err As String)
        If ErrTxt <> "" Then ErrTxt = ErrTxt & vbCrLf
        ErrTxt = ErrTxt & Err
    End Sub

    ''' <summary>
    ''' Sets GDAL_DATA to the gdal-data subfolder of GdalPath and puts GdalPath first on PATH, so
    ''' libraries in that folder are found before others. The changes affect only the running
    ''' process, and each call prepends PATH again.
    ''' </summary>
    Public Sub ResetGdalEnv(GdalPath As String)
        'https://github.com/ThinkGeo/GDAL/blob/master/csharp_sample/gdalrasterapi.cs

        Dim env1 As String = "GDAL_DATA"
        Dim gdaldata As String = Environment.GetEnvironmentVariable(env1)

        If gdaldata IsNot Nothing Then
            Environment.SetEnvironmentVariable(env1, Nothing)
        End If

        '  Reset GDAL_DATA env
        Environment.SetEnvironmentVariable(env1, Trim(GdalPath) & "\gdal-data")

        Dim path As String = Environment.GetEnvironmentVariable("PATH")
        path = GdalPath & "\" & ";" & path
        Environment.SetEnvironmentVariable("PATH", path)


    End Sub

    ''' <summary>
    ''' Integer percentage of PartNmb in SumNmb, rounded by Math.Round; returns 0 when SumNmb is not
    ''' positive, so no division by zero occurs.
    ''' </summary>
    Private Function Percent(PartNmb As Integer, SumNmb As Integer) As Integer
        Dim pCent As Integer = 0


        If SumNmb > 0 Then pCent = CInt(Math.Round(PartNmb / SumNmb * 100))

        Percent = pCent

    End Function

    ''' <summary>
    ''' Builds NotCoordFolders from a windows-1251 text file, one rule per line. Lines are trimmed
    ''' and uppercased, and blank lines are skipped, so an empty file yields an empty list and True.
    ''' Any exception closes the reader, sets the list to Nothing and returns False. The previous
    ''' rule set is discarded either way.
    ''' </summary>
    Private Function ReadNotCoordDef(NotCoordDefPath As String) As Boolean

        NotCoordFolders = New List(Of NotCoordFolderClass)

        Dim FileReader As System.IO.TextReader = Nothing

        Dim simpleWord As String

        Try
            FileReader = New System.IO.StreamReader(NotCoordDefPath, System.Text.Encoding.GetEncoding("windows-1251"))
            simpleWord = FileReader.ReadLine

            Do Until simpleWord Is Nothing

                simpleWord = Trim(simpleWord)
                If simpleWord <> "" Then

                    NotCoordFolders.Add(New NotCoordFolderClass(simpleWord.ToUpper))
                End If
                simpleWord = FileReader.ReadLine

            Loop

            FileReader.Close()


        Catch ex As Exception
            If FileReader IsNot Nothing Then FileReader.Close()
            NotCoordFolders = Nothing
            Return False
        End Try

        Return True

    End Function

End Class
