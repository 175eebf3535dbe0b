''' <summary>
''' Builds an OSR SpatialReference in CoordSystem from a WKT string, a Proj4 string or an "EPSG:n"
''' code, recording the input in Ext_Value and Ext_Type. Each Init_From method resets ErrTxt,
''' releases any previous CoordSystem, then creates the new one and checks that it can be exported
''' to Proj4. When OnlyNotProjected is set, a projected system is rejected as the last step. After
''' any failure CoordSystem is Nothing and ErrTxt says why, so callers check ErrTxt after each call.
''' </summary>
Friend Class WKTsrsClass

    Public Enum ExtCoordType
        WKT
        Proj4 = 1
        EPSG = 2
    End Enum

    ''' <summary>
    ''' Если истина, то не допускается использование проекций
    ''' </summary>
    ''' <remarks></remarks>
    Public OnlyNotProjected As Boolean
    ''' <summary>
    ''' The trimmed input as last passed to an Init method, kept even when that call fails.
    ''' </summary>
    Public Ext_Value As String
    Public Ext_Type As ExtCoordType
    ''' <summary>
    ''' Owned by this object; Dispose and every Init call release it.
    ''' </summary>
    Public CoordSystem As OSGeo.OSR.SpatialReference

    Public ErrTxt As String

    Public Sub New()
        OnlyNotProjected = False
        Ext_Value = ""
        Ext_Type = ExtCoordType.WKT
        CoordSystem = Nothing
        ErrTxt = ""
    End Sub

    ''' <summary>
    ''' Dispatches on Ext_Type; a value outside the three members leaves the object unchanged.
    ''' </summary>
    Public Sub Init_ByType(ByVal Ext_Value As String, ByVal Ext_Type As ExtCoordType, Optional _OnlyNotProjected As Boolean = False)
        Select Case Ext_Type
            Case ExtCoordType.WKT : Call Init_From_WKT(Ext_Value, _OnlyNotProjected)
            Case ExtCoordType.Proj4 : Call Init_From_Proj4(Ext_Value, _OnlyNotProjected)
            Case ExtCoordType.EPSG : Call Init_From_EPSG(Ext_Value, _OnlyNotProjected)
        End Select
    End Sub

    Public Sub Init_From_WKT(ByVal WKT As String, Optional _OnlyNotProjected As Boolean = False)

        Ext_Value = Trim(WKT) : OnlyNotProjected = _OnlyNotProjected : Ext_Type = ExtCoordType.WKT
        ErrTxt = "" : Dispose()

        If Ext_Value = "" Then
            ErrTxt = "Пустое описание проекции"
            Return
        End If

        '---проверим файл проекции с помощью GeoWKT
        Dim WKT_office As GeoWKTNameSpace.GeoWKT
        ' GeoWKT validates the text and looks for a standard Proj4 or EPSG definition, which is
        ' preferred over parsing the raw WKT.
        WKT_office = New GeoWKTNameSpace.GeoWKT(Ext_Value)
        If WKT_office.wktWithErrors Then
            ErrTxt = "Ошибки в файле проекции"
            WKT_office = Nothing
            Return
        End If

        '---если нестандартная проекция, устанавливаем стандартную
        Dim SrcPrjDef As String = ""
        If WKT_office.wktType = GeoWKTNameSpace.GeoWKT.PRJType.NotProjected Then
            SrcPrjDef = WKT_office.Define_Geo_Proj4Def()
        Else
            SrcPrjDef = WKT_office.DefineProj4Def()
        End If
        ' Without a standard definition the raw WKT goes to OSR after a "D_" prefix is removed
        ' from the datum name; "D_Foo" becomes "Foo" wherever it occurs in the string.
        If SrcPrjDef = "" Then
            'у имени DATUM убираем префикс "D_" и создаем систему координат из исправленного WKT
            Try
                Dim newWKTsourceString As String = String.Copy(Ext_Value)
                Dim officeDatum As String = WKT_office.DATUM
                If Not officeDatum Is Nothing AndAlso officeDatum.Length > 2 AndAlso officeDatum.Substring(0, 2) = "D_" Then
                    newWKTsourceString = newWKTsourceString.Replace(officeDatum, officeDatum.Substring(2))
                End If
                CoordSystem = New OSGeo.OSR.SpatialReference(newWKTsourceString)

                If Not testConvert2Proj4() Then
                    Return
                End If

            Catch ex As Exception
                ' CoordSystem is still Nothing if the constructor itself threw, hence the check.
                If Not CoordSystem Is Nothing Then CoordSystem.Dispose()
                CoordSystem = Nothing
                ErrTxt = "не удалось обработать нестандартную проекцию (" & ex.Message & ")"
                Return
            End Try

        Else
            'определяем EPSG проекции
            Try
                CoordSystem = New OSGeo.OSR.SpatialReference("")
                ' A leading "+" marks a Proj4 string such as "+proj=longlat"; anything else is
                ' taken as an "EPSG:n" code.
                If SrcPrjDef.Substring(0, 1) = "+" Then
                    CoordSystem.ImportFromProj4(SrcPrjDef)
                Else
                    CoordSystem.ImportFromEPSG(getIntEPSG(SrcPrjDef))
                End If

                If Not testConvert2Proj4() Then
                    Return
                End If
            Catch ex As Exception
                CoordSystem.Dispose() : CoordSystem = Nothing
                ErrTxt = "не удалось обработать стандартную проекцию (" & ex.Message & ")"
                Return
            End Try
        End If

        testCoordSystemTypeType()

    End Sub

    Public Sub Init_From_EPSG(ByVal EPSGValue As String, Optional _OnlyNotProjected As Boolean = False)

        Ext_Value = Trim(EPSGValue) : OnlyNotProjected = _OnlyNotProjected : Ext_Type = ExtCoordType.EPSG
        ErrTxt = "" : Dispose()

        If Ext_Value = "" Then
            ErrTxt = "Пустое описание проекции"
            Return
        End If

        Try
            CoordSystem = New OSGeo.OSR.SpatialReference("")
            ' Expects the form "EPSG:n"; a rest that is not a number throws here and is reported
            ' through ErrTxt.
            CoordSystem.ImportFromEPSG(getIntEPSG(Ext_Value))

            If Not testConvert2Proj4() Then
                Return
            End If
        Catch ex As Exception
            CoordSystem.Dispose() : CoordSystem = Nothing
            ErrTxt = "не удалось обработать проекцию (" & ex.Message & ")"
            Return
        End Try


        testCoordSystemTypeType()
    End Sub

    Public Sub Init_From_Proj4(ByVal Proj4Value As String, Optional _OnlyNotProjected As Boolean = False)

        Ext_Value = Trim(Proj4Value) : OnlyNotProjected = _OnlyNotProjected : Ext_Type = ExtCoordType.Proj4
        ErrTxt = "" : Dispose()

        If Ext_Value = "" Then
            ErrTxt = "Пустое описание проекции"
            Return
        End If

        Try
            CoordSystem = New OSGeo.OSR.SpatialReference("")
            CoordSystem.ImportFromProj4(Trim(Proj4Value))

            If Not testConvert2Proj4() Then
                Return
            End If
        Catch ex As Exception
            CoordSystem.Dispose() : CoordSystem = Nothing
            ErrTxt = "не удалось обработать проекцию"
            Return
        End Try

        testCoordSystemTypeType()
    End Sub

    ''' <summary>
    ''' Can be called repeatedly; afterwards CoordSystem is Nothing.
    ''' </summary>
    Public Sub Dispose()
        If Not CoordSystem Is Nothing Then
            CoordSystem.Dispose() : CoordSystem = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Drops the five-character "EPSG:" prefix, so "EPSG:4326" gives 4326; shorter strings or
    ''' non-digits throw.
    ''' </summary>
    Private Function getIntEPSG(ByVal EPSG As String) As Integer
        Return CInt(EPSG.Substring(5))
    End Function

    ''' <summary>
    ''' Export to Proj4 serves only as a check that OSR can handle the system; the exported text is
    ''' discarded.
    ''' </summary>
    Private Function testConvert2Proj4() As Boolean
        Try
            Dim proj4 As String = ""
            CoordSystem.ExportToProj4(proj4)

        Catch ex As Exception
            CoordSystem.Dispose() : CoordSystem = Nothing
            ErrTxt = "не удалось обработать проекцию (" & ex.Message & ")"
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' IsProjected returns non-zero for projected systems, which are disposed when only geographic
    ''' ones are allowed.
    ''' </summary>
    Private Function testCoordSystemTypeType() As Boolean
        If OnlyNotProjected AndAlso CoordSystem.IsProjected() <> 0 Then
            CoordSystem.Dispose() : CoordSystem = Nothing
            ErrTxt = "задана спроектированная система координат (допустима только географическая)"
            Return False
        End If

        Return True
    End Function


End Class
