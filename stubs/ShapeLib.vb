' Stand-in for MapTools.ShapeLib, the .NET wrapper of shapelib, which can't be had here.
' It hands every call on to Debian's shapelib (libshp.so.2). Only the members that src/ calls.
Namespace MapTools

    Public Class ShapeLib

        Private Const Lib_ As String = "libshp.so.2"

        Public Enum ShapeType
            Point = 1
            PolyLine = 3
            PolyGon = 5
        End Enum

        Public Enum PartType
            SHPP_RING = 5
        End Enum

        Public Enum DBFFieldType
            FTString
            FTInteger
            FTDouble
            FTLogical
            FTDate
        End Enum

        ''' <summary>
        ''' The head of shapelib's SHPObject, in its field order as far as padfY.
        ''' </summary>
        <StructLayout(LayoutKind.Sequential)>
        Public Class SHPObject
            ''' <summary>
            ''' An object read through this class carries no Z or M arrays and no bounding box,
            ''' which the wrapper's SHPObject holds after padfY.
            ''' </summary>
            Public shpType As ShapeType
            Public nShapeId As Integer
            Public nParts As Integer
            Public paPartStart As IntPtr
            Public paPartType As IntPtr
            Public nVertices As Integer
            Public padfX As IntPtr
            Public padfY As IntPtr
        End Class

        ' shapelib gets the raw path text, so the backslashes the program builds become slashes.
        Private Shared Function NativePath(ByVal path As String) As String
            Return path.Replace("\", "/")
        End Function

        <DllImport(Lib_, EntryPoint:="SHPOpen")>
        Private Shared Function SHPOpen_(ByVal pszShapeFile As String, ByVal pszAccess As String) As IntPtr
        End Function
        Public Shared Function SHPOpen(ByVal szShapeFile As String, ByVal szAccess As String) As IntPtr
            Return SHPOpen_(NativePath(szShapeFile), szAccess)
        End Function

        <DllImport(Lib_, EntryPoint:="SHPCreate")>
        Private Shared Function SHPCreate_(ByVal pszShapeFile As String, ByVal nShapeType As ShapeType) As IntPtr
        End Function
        Public Shared Function SHPCreate(ByVal szShapeFile As String, ByVal shpType As ShapeType) As IntPtr
            Return SHPCreate_(NativePath(szShapeFile), shpType)
        End Function

        <DllImport(Lib_)>
        Public Shared Sub SHPGetInfo(ByVal hSHP As IntPtr, ByRef pnEntities As Integer, ByRef pshpType As ShapeType,
                                     ByVal adfMinBound As Double(), ByVal adfMaxBound As Double())
        End Sub

        <DllImport(Lib_)>
        Public Shared Function SHPReadObject(ByVal hSHP As IntPtr, ByVal iShape As Integer) As IntPtr
        End Function

        <DllImport(Lib_)>
        Public Shared Function SHPWriteObject(ByVal hSHP As IntPtr, ByVal iShape As Integer, ByVal psObject As IntPtr) As Integer
        End Function

        <DllImport(Lib_)>
        Public Shared Sub SHPDestroyObject(ByVal psObject As IntPtr)
        End Sub

        <DllImport(Lib_)>
        Public Shared Function SHPCreateSimpleObject(ByVal shpType As ShapeType, ByVal nVertices As Integer,
                                                     ByVal adfX As Double(), ByVal adfY As Double(), ByVal adfZ As Double()) As IntPtr
        End Function

        <DllImport(Lib_)>
        Public Shared Function SHPCreateObject(ByVal shpType As ShapeType, ByVal nShapeId As Integer, ByVal nParts As Integer,
                                               ByVal panPartStart As Integer(), ByVal paPartType As PartType(),
                                               ByVal nVertices As Integer, ByVal adfX As Double(), ByVal adfY As Double(),
                                               ByVal padfZ As Double(), ByVal padfM As Double()) As IntPtr
        End Function

        <DllImport(Lib_)>
        Public Shared Sub SHPClose(ByVal hSHP As IntPtr)
        End Sub

        <DllImport(Lib_, EntryPoint:="DBFOpen")>
        Private Shared Function DBFOpen_(ByVal pszDBFFile As String, ByVal pszAccess As String) As IntPtr
        End Function
        Public Shared Function DBFOpen(ByVal szDBFFile As String, ByVal szAccess As String) As IntPtr
            Return DBFOpen_(NativePath(szDBFFile), szAccess)
        End Function

        <DllImport(Lib_, EntryPoint:="DBFCreate")>
        Private Shared Function DBFCreate_(ByVal pszDBFFile As String) As IntPtr
        End Function
        Public Shared Function DBFCreate(ByVal szDBFFile As String) As IntPtr
            Return DBFCreate_(NativePath(szDBFFile))
        End Function

        <DllImport(Lib_)>
        Public Shared Function DBFGetFieldCount(ByVal hDBF As IntPtr) As Integer
        End Function

        <DllImport(Lib_)>
        Public Shared Function DBFGetRecordCount(ByVal hDBF As IntPtr) As Integer
        End Function

        <DllImport(Lib_)>
        Public Shared Function DBFAddField(ByVal hDBF As IntPtr, ByVal szFieldName As String, ByVal eType As DBFFieldType,
                                           ByVal nWidth As Integer, ByVal nDecimals As Integer) As Integer
        End Function

        <DllImport(Lib_, EntryPoint:="DBFGetFieldInfo")>
        Private Shared Function DBFGetFieldInfo_(ByVal hDBF As IntPtr, ByVal iField As Integer, ByVal szFieldName As Byte(),
                                                 ByRef pnWidth As Integer, ByRef pnDecimals As Integer) As DBFFieldType
        End Function
        ''' <summary>
        ''' The name is appended to szFieldName, so any text already in the builder stays in front
        ''' of it; through the wrapper's direct call the field name replaces the builder's contents.
        ''' </summary>
        Public Shared Function DBFGetFieldInfo(ByVal hDBF As IntPtr, ByVal iField As Integer, ByVal szFieldName As System.Text.StringBuilder,
                                               ByRef pnWidth As Integer, ByRef pnDecimals As Integer) As DBFFieldType
            Dim name(11) As Byte
            DBFGetFieldInfo = DBFGetFieldInfo_(hDBF, iField, name, pnWidth, pnDecimals)
            szFieldName.Append(FromNative(name))
        End Function

        <DllImport(Lib_)>
        Public Shared Function DBFReadIntegerAttribute(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer) As Integer
        End Function

        <DllImport(Lib_)>
        Public Shared Function DBFReadDoubleAttribute(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer) As Double
        End Function

        ' shapelib returns a pointer into its own buffer: the text is copied, never freed here.
        <DllImport(Lib_, EntryPoint:="DBFReadStringAttribute")>
        Private Shared Function DBFReadStringAttribute_(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer) As IntPtr
        End Function
        Public Shared Function DBFReadStringAttribute(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer) As String
            Dim p As IntPtr = DBFReadStringAttribute_(hDBF, iShape, iField)
            If p = IntPtr.Zero Then Return ""
            Dim n As Integer = 0
            While Marshal.ReadByte(p, n) <> 0
                n += 1
            End While
            Dim bytes(n - 1) As Byte
            Marshal.Copy(p, bytes, 0, n)
            Return FromNative(bytes)
        End Function

        <DllImport(Lib_, EntryPoint:="DBFReadLogicalAttribute")>
        Private Shared Function DBFReadLogicalAttribute_(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer) As IntPtr
        End Function
        Public Shared Function DBFReadLogicalAttribute(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer) As Boolean
            Dim p As IntPtr = DBFReadLogicalAttribute_(hDBF, iShape, iField)
            If p = IntPtr.Zero Then Return False
            Return "TtYy".IndexOf(ChrW(Marshal.ReadByte(p))) >= 0
        End Function

        ' libshp 1.5 has no date calls: a date field holds the text YYYYMMDD.
        Public Shared Function DBFReadDateAttribute(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer) As Date
            Return Date.ParseExact(DBFReadStringAttribute(hDBF, iShape, iField), "yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
        End Function

        <DllImport(Lib_)>
        Public Shared Function DBFWriteIntegerAttribute(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer, ByVal nFieldValue As Integer) As Integer
        End Function

        <DllImport(Lib_)>
        Public Shared Function DBFWriteDoubleAttribute(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer, ByVal dFieldValue As Double) As Integer
        End Function

        <DllImport(Lib_, EntryPoint:="DBFWriteStringAttribute")>
        Private Shared Function DBFWriteStringAttribute_(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer, ByVal szFieldValue As Byte()) As Integer
        End Function
        Public Shared Function DBFWriteStringAttribute(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer, ByVal szFieldValue As String) As Integer
            Return DBFWriteStringAttribute_(hDBF, iShape, iField, ToNative(szFieldValue))
        End Function

        <DllImport(Lib_, EntryPoint:="DBFWriteLogicalAttribute")>
        Private Shared Function DBFWriteLogicalAttribute_(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer, ByVal lFieldValue As Byte) As Integer
        End Function
        Public Shared Function DBFWriteLogicalAttribute(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer, ByVal lFieldValue As Boolean) As Integer
            Return DBFWriteLogicalAttribute_(hDBF, iShape, iField, AscW(If(lFieldValue, "T"c, "F"c)))
        End Function

        Public Shared Function DBFWriteDateAttribute(ByVal hDBF As IntPtr, ByVal iShape As Integer, ByVal iField As Integer, ByVal dateValue As Date) As Integer
            Return DBFWriteStringAttribute(hDBF, iShape, iField, dateValue.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture))
        End Function

        <DllImport(Lib_)>
        Public Shared Sub DBFClose(ByVal hDBF As IntPtr)
        End Sub

        ' The text of the table goes in the system's ANSI code page, as the wrapper hands it over.
        Private Shared Function FromNative(ByVal bytes As Byte()) As String
            Dim n As Integer = Array.IndexOf(bytes, CByte(0))
            If n < 0 Then n = bytes.Length
            Return System.Text.Encoding.Default.GetString(bytes, 0, n)
        End Function

        Private Shared Function ToNative(ByVal text As String) As Byte()
            Return System.Text.Encoding.Default.GetBytes(If(text, "") & ChrW(0))
        End Function

    End Class

End Namespace
