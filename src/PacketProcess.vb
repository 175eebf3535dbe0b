''' <summary>
''' Drives a batch over every .shp under a root folder. The constructor collects the file list and,
''' unless only default projections are wanted, builds one shared ProcessShape for the conversion.
''' Process(i) is then called for each index from 0 to nFiles - 1. Depending on TransType it writes
''' a default .prj for files that lack one, skips files in folders marked as having no coordinates,
''' and hands the file to ProcessShape. It reports the outcome as a FileProsessStatus and fills
''' ErrTxt on failure.
''' </summary>
Friend Class PacketProcess
    Public ReadOnly Property nFiles As Integer
        Get
            Return SourcePathList.Count
        End Get
    End Property
    Default Public ReadOnly Property iFile(ByVal i) As String
        Get
            Return SourcePathList(i)
        End Get
    End Property
    Public ErrTxt As String

    Public Sub New(ByVal TransType As Form1.TransTypeCode,
                   ByVal default_SourcePRJ As String,
                   ByVal NotCoordFolders As List(Of Form1.NotCoordFolderClass),
                   ByVal mainPath As String,
                   ByVal tmpPath As String,
                   ByVal TargetCoordRef As Proj4Net.CoordinateReferenceSystem,
                   ByVal TargetPrj As String)

        Me.mainPath = Trim(mainPath)
        Me.TransType = TransType
        Me.default_SourcePRJ = default_SourcePRJ
        Me.NotCoordFolders = NotCoordFolders
        Me.tmpPath = Trim(tmpPath)
        TargetPRJ = Trim(TargetPrj)
        ' wrt exists only in modes that transform, and Process returns before using it in
        ' OnlyDefault mode. If ProcessShape reports an error, the constructor stops before listing
        ' files and ErrTxt holds that message.
        If Me.TransType <> Form1.TransTypeCode.OnlyDefault Then
            wrt = New ProcessShape(tmpPath, default_SourcePRJ, TargetCoordRef, TargetPrj)
            If wrt.ErrTxt <> "" Then
                ErrTxt = wrt.ErrTxt
                Exit Sub
            End If
        End If
        ' The search is recursive, so shapefiles in every subfolder of mainPath are included.
        SourcePathList = IO.Directory.GetFiles(Me.mainPath, "*.shp", IO.SearchOption.AllDirectories)
        ErrTxt = ""
    End Sub
    Public Enum FileProsessStatus
        ErrProcess
        OnlySetDefaultCoord
        OnlyTransform
        SetDefaultCoordAndTransform
        None
        NotNeeed
    End Enum


    Public Function Process(ByVal iFile As Integer) As FileProsessStatus
        Dim Wrt_TransType As ShapeReadWriteClass.TRANS_TYPE
        ErrTxt = ""
        Dim sourcePath = SourcePathList(iFile)
        Dim sourcePathWithoutExtension = ProcessShape.FilePath2FilePathWithoutExtension(sourcePath)
        Dim sourcePRJ = sourcePathWithoutExtension & ".prj"
        Dim FlagSetDefaultCoord = False
        ' A default .prj is written only when none exists; an existing .prj is never replaced by
        ' this method.
        If Not IO.File.Exists(sourcePRJ) Then
            Select Case TransType
                Case Form1.TransTypeCode.TransAndDefault, Form1.TransTypeCode.OnlyDefault
                    'формируем все проекции как по умолчанию
                    'проверка Файла данных попадает ли в один из путей без проекции
                    Dim InNotCoordFolder = False
                    For Each cNotCoordFolder In NotCoordFolders
                        ' A file under any folder listed as having no coordinates is left alone,
                        ' even in modes that otherwise write defaults.
                        If cNotCoordFolder.myFile(sourcePath, mainPath) Then
                            InNotCoordFolder = True
                            Exit For
                        End If
                    Next
                    If InNotCoordFolder Then
                        'создание файла проекции не нужно - путь файла без проекции
                        Process = FileProsessStatus.None
                        Exit Function
                    End If

                    If Not ProcessShape.createPRJ(sourcePRJ, default_SourcePRJ) Then
                        ErrTxt = "не удалось записать файл PRJ"
                        Process = FileProsessStatus.ErrProcess
                        Exit Function
                    End If
                    FlagSetDefaultCoord = True
                ' In OnlyTrans mode, files without a PRJ are skipped entirely.
                Case Form1.TransTypeCode.OnlyTrans
                    'пропускаем обработку
                    Process = FileProsessStatus.None
                    Exit Function
            End Select
        End If

        ' For example, in OnlyDefault mode a roads.shp without a .prj, outside the listed folders,
        ' gives OnlySetDefaultCoord. With a .prj already present it gives None.
        If TransType = Form1.TransTypeCode.OnlyDefault Then
            ' нужно только проверить создание файла проекции и выйти
            If FlagSetDefaultCoord Then
                Process = FileProsessStatus.OnlySetDefaultCoord
            Else
                Process = FileProsessStatus.None
            End If
            Exit Function
        End If

        ' ProcessShape reports through Wrt_TransType whether a conversion was done. Its error text
        ' is prefixed with the file path.
        If Not wrt.Process(SourcePathList(iFile), Wrt_TransType) Then
            ErrTxt = SourcePathList(iFile) & ":" & wrt.ErrTxt
            Process = FileProsessStatus.ErrProcess
            Exit Function
        End If

        If Wrt_TransType = ShapeReadWriteClass.TRANS_TYPE.NoTransform Then
            'проекция задана в виде произвольного Prj пересчет не нужен или если не файл не в прямоугольных координатах, то null
            Process = FileProsessStatus.NotNeeed
            Exit Function
        End If
        If FlagSetDefaultCoord Then
            'проекция не задана - создан PRJ по умолчанию и сделано преобразование
            Process = FileProsessStatus.SetDefaultCoordAndTransform
        Else
            'только преобразование
            Process = FileProsessStatus.OnlyTransform
        End If
    End Function

    Private mainPath As String
    Private TransType As Form1.TransTypeCode
    Private tmpPath As String
    Private default_SourcePRJ As String
    Private NotCoordFolders As List(Of Form1.NotCoordFolderClass)
    Private TargetPRJ As String
    Private wrt As ProcessShape
    Private SourcePathList As String()
End Class
