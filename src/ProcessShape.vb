''' <summary>
''' Converts one shapefile set in place through a temporary folder. It writes a reprojected copy
''' under tmpPath, then swaps that copy into the source folder, keeping a backup under tmpPath\Src
''' so the originals can be restored if the swap fails. A set is every file that shares the .shp's
''' base name, and the shared helpers copyPath and clearPath copy or delete such sets by base name.
''' The constructor creates tmpPath, so its ErrTxt must be empty before Process is used.
''' </summary>
Class ProcessShape

    ''' <summary>
    ''' Returns True both when the file needed no conversion and when it was converted and swapped
    ''' in; Wrt_TransType tells the two apart.
    ''' </summary>
    Public Function Process(ByVal shpPath As String, ByRef Wrt_TransType As ShapeReadWriteClass.TRANS_TYPE) As Boolean
        ErrTxt = ""
        Dim sourcePathWithoutExtension = FilePath2FilePathWithoutExtension(shpPath)
        Dim tmpPath_withoutExtension = tmpPath & "\" & IO.Path.GetFileName(sourcePathWithoutExtension)

        ' Files left from an earlier run with the same base name are deleted first, because
        ' File.Copy below does not overwrite existing files.
        If Not clearPath(tmpPath_withoutExtension) Then
            ErrTxt = "не удалось очистить папку для формирования временных файлов"
            Return False
        End If
        Dim sourcePRJ = sourcePathWithoutExtension & ".prj"
        ' The default .prj is written into the source folder itself, so the source set keeps it
        ' even if later steps fail. With no default, the file is rejected.
        If Not IO.File.Exists(sourcePRJ) Then
            If default_SourcePRJ <> "" Then
                If Not createPRJ(sourcePRJ, default_SourcePRJ) Then
                    ErrTxt = "не удалось записать файл PRJ"
                    Return False
                End If
            Else
                ErrTxt = "отсутствует обязательный файл PRJ"
                Return False
            End If
        End If
        Dim SHP_read_write = New ShapeReadWriteClass()
        If Not SHP_read_write.Open(sourcePathWithoutExtension, tmpPath_withoutExtension, TargetCoordRef) Then
            ErrTxt = SHP_read_write.ErrTxt
            SHP_read_write.Close()
            clearPath(tmpPath_withoutExtension)
            Return False
        End If
        Wrt_TransType = SHP_read_write.TransType
        ' NoTransform discards the temporary set and leaves the source set unmodified.
        If SHP_read_write.TransType = ShapeReadWriteClass.TRANS_TYPE.NoTransform Then
            SHP_read_write.Close()
            If Not clearPath(tmpPath_withoutExtension) Then
                ErrTxt = "не удалось очистить папку для формирования временных файлов"
                Return False
            End If
            Return True
        End If

        ' Objects are read, converted and written in record order, and the first failure discards
        ' the temporary set. GC.Collect forces a full collection after each object.
        For iObj = 0 To SHP_read_write.kObjects - 1
            If Not SHP_read_write.ReadWrite_RingsShp(iObj) Then
                ErrTxt = SHP_read_write.ErrTxt
                SHP_read_write.Close()
                clearPath(tmpPath_withoutExtension)
                Return False
            End If
            GC.Collect()
        Next
        SHP_read_write.Close()
        GC.Collect()
        ' The result gets the target .prj text. The .dbf and .cpg are copied unchanged, since only
        ' the geometry is rewritten.
        Dim resShp = tmpPath_withoutExtension & ".prj"
        If Not createPRJ(resShp, TargetPRJ) Then
            ErrTxt = "не удалось записать в TMP результирующий файл PRJ"
            Return False
        End If
        'copy dbf file if exists
        Dim SRCdbf = sourcePathWithoutExtension & ".dbf"
        Dim resDBF = tmpPath_withoutExtension & ".dbf"
        If IO.File.Exists(SRCdbf) Then
            Try
                IO.File.Copy(SRCdbf, resDBF)
            Catch ex As Exception
                ErrTxt = "не удалось скопировать в TMP файл DBF"
                Return False
            End Try
        End If
        'copy cpg file if exists
        Dim SRCcpg = sourcePathWithoutExtension & ".cpg"
        Dim rescpg = tmpPath_withoutExtension & ".cpg"
        If IO.File.Exists(SRCcpg) Then
            Try
                IO.File.Copy(SRCcpg, rescpg)
            Catch ex As Exception
                ErrTxt = "не удалось скопировать в TMP файл CPG"
                Return False
            End Try
        End If
        ' The source set is first saved in tmpPath\Src, and is put back when one of the two steps
        ' below fails.
        Dim srcCopy_withoutExtension = tmpPath & "\Src\" & IO.Path.GetFileName(sourcePathWithoutExtension)
        IO.Directory.CreateDirectory(tmpPath & "\Src")
        If Not clearPath(srcCopy_withoutExtension) OrElse Not copyPath(sourcePathWithoutExtension, srcCopy_withoutExtension) Then
            ErrTxt = "не удалось сохранить в TMP исходные файлы"
            Return False
        End If
        ' If deleting the originals or copying the result in fails, the source base name is
        ' cleared again and the backup from tmpPath\Src is copied back.
        If Not clearPath(sourcePathWithoutExtension) Then
            ErrTxt = "не удалось очистить папку исходных файлов"
            clearPath(sourcePathWithoutExtension) : copyPath(srcCopy_withoutExtension, sourcePathWithoutExtension)
            Return False
        End If
        If Not copyPath(tmpPath_withoutExtension, sourcePathWithoutExtension) Then
            ErrTxt = "не удалось скопировать результат в папку исходных файлов"
            clearPath(sourcePathWithoutExtension) : copyPath(srcCopy_withoutExtension, sourcePathWithoutExtension)
            Return False
        End If
        ' The backup is removed only after the result is in place.
        clearPath(srcCopy_withoutExtension)
        If Not clearPath(tmpPath_withoutExtension) Then
            ErrTxt = "не удалось очистить папку для формирования временных файлов"
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Overwrites any existing file and writes the text in windows-1251. Any exception becomes
    ''' False.
    ''' </summary>
    Public Shared Function createPRJ(ByVal prjPath As String, ByVal prjTxt As String) As Boolean
        Try
            Using sw As System.IO.TextWriter = New System.IO.StreamWriter(prjPath, False, System.Text.Encoding.GetEncoding("windows-1251"))
                sw.Write(prjTxt)
            End Using
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Example: data\roads.shp gives data\roads.
    ''' </summary>
    Public Shared Function FilePath2FilePathWithoutExtension(ByVal FilePath As String) As String
        Dim folder = IO.Path.GetDirectoryName(FilePath)
        Return folder & "\" & IO.Path.GetFileNameWithoutExtension(FilePath)
    End Function

    Public Shared Function copyPath(ByVal FROM_Path As String, ByVal TO_Path As String) As Boolean
        Dim MyFolder = IO.Path.GetDirectoryName(FROM_Path)
        ' The pattern roads.* also matches names such as roads.x.shp, which belong to another set
        ' and are passed over.
        Dim Name = IO.Path.GetFileName(FROM_Path) & ".*"
        Dim MyFilesFROM = IO.Directory.GetFiles(MyFolder, Name)
        Try
            For Each myFileFROM In MyFilesFROM
                ' Only files whose whole base name equals the set name, ignoring case, are copied.
                ' Each keeps its file name and goes into TO_Path's folder, so both paths must
                ' share a base name, as every call in Process does.
                If IO.Path.GetFileNameWithoutExtension(myFileFROM).ToUpper <> IO.Path.GetFileName(FROM_Path).ToUpper Then Continue For
                Dim myFileTO = IO.Path.GetDirectoryName(TO_Path) & "\" & IO.Path.GetFileName(myFileFROM)
                IO.File.Copy(myFileFROM, myFileTO)
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Deletes every file whose base name equals the last segment of mySRC_Path, whatever its
    ''' extension, ignoring case. The folder must exist, since the listing runs before the Try. A
    ''' failed delete returns False with the earlier files already gone.
    ''' </summary>
    Public Shared Function clearPath(ByVal mySRC_Path As String) As Boolean
        Dim MyDirectory = IO.Path.GetDirectoryName(mySRC_Path)
        Dim Name = IO.Path.GetFileName(mySRC_Path) & ".*"
        Dim MyFiles = IO.Directory.GetFiles(MyDirectory, Name)
        Try
            For Each MyFile In MyFiles
                If IO.Path.GetFileNameWithoutExtension(MyFile).ToUpper <> IO.Path.GetFileName(mySRC_Path).ToUpper Then Continue For
                IO.File.Delete(MyFile)
            Next
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Trims the text inputs and creates tmpPath when it is missing. A failure is reported only
    ''' through ErrTxt, which PacketProcess checks.
    ''' </summary>
    Public Sub New(ByVal tmpPath As String, ByVal default_SourcePRJ As String, TargetCoordRef As Proj4Net.CoordinateReferenceSystem, ByVal TargetPRJ As String)
        Me.tmpPath = Trim(tmpPath)
        Me.default_SourcePRJ = Trim(default_SourcePRJ)
        Me.TargetCoordRef = TargetCoordRef
        Me.TargetPRJ = Trim(TargetPRJ)
        ErrTxt = ""
        Try
            If IO.Directory.Exists(Me.tmpPath) Then
            Else
                IO.Directory.CreateDirectory(Me.tmpPath)
            End If
        Catch ex As Exception
            ErrTxt = "Ошибка при проверке папки для формирования временных файлов"
            Exit Sub
        End Try

    End Sub

    Private tmpPath As String
    Private default_SourcePRJ As String
    Private TargetCoordRef As Proj4Net.CoordinateReferenceSystem
    Private TargetPRJ As String
    Public ErrTxt As String

End Class
