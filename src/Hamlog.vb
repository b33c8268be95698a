' Declares the native entry points of two log DLLs, the memory layouts of the structures they
' fill, and module-level state that the rest of the program reads and writes between calls.
' THW2VBNET.dll calls take integer handles and exchange text through ANSI strings and
' StringBuilder buffers. Hamlog50.dll calls pass DbfHandle2 and IdxHandle structures by reference,
' so the DLL can update them in place. Shift_JIS helpers measure, pad, truncate and null-trim text
' in bytes. read_hdb_rec runs the open, count and close calls in sequence to store the record
' count of the configured file.
Imports System.Runtime.InteropServices
Imports System.Text

Module Hamlog

    Public Const WM_CLOSE As Long = &H10
    Public Const KAKUNIN_NO = &H10
    Public Const IsQSOdata = &H10

    Public ReadCount As Integer
    Public OpenResult As Integer
    Public MessageCode As Integer
    Public DataCheck As Integer
    Public TimeCheck As Integer
    Public Inid As Integer
    Public RecordNo As Long
    ''' <summary>
    ''' Set by read_hdb_rec to the record count of the file named in hamlog_hdb_dir.
    ''' </summary>
    Public recno As Long
    Public success As Integer

    Public datastring As String


    Public Declare Function InitHamlogDLL Lib "THW2VBNET.dll" () As Integer
    Public Declare Sub DoneHamlogDLL Lib "THW2VBNET.dll" ()
    ''' <summary>
    ''' LPStr sends the .NET string to the DLL as a null-terminated ANSI copy.
    ''' </summary>
    Public Declare Function HamlogOpen Lib "THW2VBNET.dll" (ByVal handle As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal f As String, ByVal v As Integer) As Integer
    Public Declare Sub HamlogClose Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal i As Integer)
    ''' <summary>
    ''' m is ByRef, so the DLL can hand back a second value through it alongside the function
    ''' result.
    ''' </summary>
    Public Declare Function THW_update Lib "THW2VBNET.dll" (ByVal handle1 As Integer, ByVal handle2 As Integer, ByVal r As Integer, ByVal p As Integer, ByRef m As Integer) As Integer
    Public Declare Function THW_read Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal n As Integer, ByVal i As Integer) As Integer
    Public Declare Function THW_append Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal n As Integer, ByRef i As Integer) As Integer
    Public Declare Function THW_skip Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal n As Integer, ByVal i As Integer) As Integer
    Public Declare Function THW_seek Lib "THW2VBNET.dll" (ByVal handle As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal s As String, ByVal i As Integer) As Integer
    Public Declare Function THW_top Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal i As Integer) As Integer
    Public Declare Function THW_btm Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal i As Integer) As Integer
    Public Declare Function THW_flush Lib "THW2VBNET.dll" (ByVal handle As Integer) As Integer
    Public Declare Function dbf_read_Master Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal n As Integer, ByVal i As Integer) As Integer
    ''' <summary>
    ''' Two dbf_rcount declarations coexist as overloads: this one takes an integer handle and a
    ''' Boolean, the Hamlog50.dll one takes a DbfHandle2, and the argument types decide which
    ''' library is called.
    ''' </summary>
    Public Declare Function dbf_rcount Lib "THW2VBNET.dll" (ByVal handle As Integer, ByVal isQSO As Boolean) As Integer
    ''' <summary>
    ''' The DLL writes text into s, so buffersize should not exceed the StringBuilder's capacity,
    ''' which for readbuffer is 1000.
    ''' </summary>
    Public Declare Function THWVB_ReadBuffer Lib "THW2VBNET.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal s As StringBuilder, ByVal buffersize As Int32, ByVal handle As Integer, ByVal index As Integer) As Integer
    Public Declare Function THWVB_SetBuffer Lib "THW2VBNET.dll" (ByVal handle As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal s As String, ByVal i As Short) As Integer
    Public Declare Function THWVB_CopyBuffer Lib "THW2VBNET.dll" (ByVal handle_dst As Integer, ByVal handle_src As Integer) As Integer
    Public Declare Function THWVB_ReadMasterBuffer Lib "THW2VBNET.dll" (<MarshalAs(UnmanagedType.LPStr)> ByVal s As StringBuilder, ByVal buffersize As Int32, ByVal handle As Integer, ByVal index As Integer) As Integer

    ''' <summary>
    ''' VBByRefStr passes each string by reference, so text the DLL writes into it is copied back
    ''' into the caller's variable.
    ''' </summary>
    Public Declare Function MakeIndex Lib "Hamlog50.dll" (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef s As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef k As String, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef i As String) As Integer
    ''' <summary>
    ''' idx_open fills the IdxHandle passed ByRef, and that filled structure is what idx_search,
    ''' idx_top, idx_next and idx_close take afterwards.
    ''' </summary>
    Public Declare Function idx_open Lib "Hamlog50.dll" (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef s As String, ByRef p As IdxHandle) As Integer
    Public Declare Sub idx_close Lib "Hamlog50.dll" (ByRef p As IdxHandle)
    Public Declare Function dbf_open Lib "Hamlog50.dll" (<MarshalAs(UnmanagedType.VBByRefStr)> ByRef s As String, ByRef d As DbfHandle2) As Integer
    Public Declare Sub dbf_close Lib "Hamlog50.dll" (ByRef d As DbfHandle2)
    Public Declare Function dbf_rcount Lib "Hamlog50.dll" (ByRef d As DbfHandle2) As Integer
    Public Declare Function idx_search Lib "Hamlog50.dll" (ByRef p As IdxHandle, <MarshalAs(UnmanagedType.VBByRefStr)> ByRef s As String, ByVal l As Integer) As Integer
    Public Declare Function idx_back Lib "Hamlog50.dll" (ByRef p As IdxHandle) As Integer
    Public Declare Function idx_top Lib "Hamlog50.dll" (ByRef p As IdxHandle) As Integer
    Public Declare Function idx_bottom Lib "Hamlog50.dll" (ByRef p As IdxHandle) As Integer
    Public Declare Function SetDbsShare Lib "Hamlog50.dll" (ByVal i As Integer) As Boolean
    Public Declare Function idx_next Lib "Hamlog50.dll" (ByRef p As IdxHandle) As Integer


    ''' <summary>
    ''' Field order and fixed array sizes define the memory the DLL reads and writes, so reordering
    ''' or resizing fields changes what the DLL sees.
    ''' </summary>
    Public Structure DbfHandle2
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=4)> <VBFixedArray(4)> Public LastUpdate() As Byte
        Public Rcount As Integer
        Public hsize As Integer
        Public RecordNumber As Integer
        Public FileHandle As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=260)> <VBFixedArray(260)> Public Temp() As Byte

        ' 固定長配列の初期化
        Public Sub Initialize()
            ' VB array bounds are upper bounds, so ReDim LastUpdate(4) makes five elements and
            ' Temp(260) makes 261; both arrays stay Nothing until Initialize runs.
            ReDim LastUpdate(4)
            ReDim Temp(260)
        End Sub
    End Structure

    ''' <summary>
    ''' read_hdb_rec uses DbfHandle only; LogDbfHandle is separate storage of the same layout.
    ''' </summary>
    Public LogDbfHandle As DbfHandle2
    Public DbfHandle As DbfHandle2


    Public Structure TThLog
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=3927)> <VBFixedArray(3927)> Public QsoBuffer() As Byte

        ' 固定長配列の初期化
        Public Sub Initialize()
            ' Like the other Initialize methods, this allocates the buffer (3928 elements for
            ' upper bound 3927) before the structure is used.
            ReDim QsoBuffer(3927)
        End Sub
    End Structure

    Public log As TThLog

    Public Structure IdxHandle
        Public Position As Integer
        Public FileHandle As Integer
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=260)> <VBFixedArray(260)> Public Temp() As Byte

        ' 固定長配列の初期化
        Public Sub Initialize()
            ReDim Temp(260)
        End Sub

    End Structure

    Public THindx As IdxHandle


    Public Structure JccgMasBuffer2
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=55)> <VBFixedArray(55)> Public buff() As Byte

        ' 固定長配列の初期化
        Public Sub Initialize()
            ReDim buff(55)
        End Sub
    End Structure

    Public JccgMasBuffer As JccgMasBuffer2

    Public FilePosition1 As Integer
    Public FilePosition2 As Integer

    Public count_file_rec As Integer
    Public count_file_rec_filename As String

    ''' <summary>
    ''' Capacity 1000 gives the DLL read calls a preallocated output buffer.
    ''' </summary>
    Public readbuffer As StringBuilder = New StringBuilder(1000)
    Public LogHandleOne As Integer = 0
    Public LogHandleTwo As Integer = 1


    Private hdb_dat(17) As String

    Public strBuffer As StringBuilder = New StringBuilder
    Public YearCurrent As String
    Public ymd_utc As String
    Public hhmm_utc As String
    Public ymd_jst As String
    Public hhmm_jst As String
    Public DateCurrent As String


    ''' <summary>
    ''' Counts bytes in code page 932 (Shift_JIS), where ASCII characters take one byte and most
    ''' Japanese characters take two; for example, "JA1あ" gives 5.
    ''' </summary>
    Public Function LenB(ByVal str As String) As Integer
        Return System.Text.Encoding.GetEncoding(932).GetByteCount(str)
    End Function

    ''' <summary>
    ''' Returns Mystring fitted to exactly nLen Shift_JIS bytes: shorter text is padded with spaces,
    ''' and longer text is cut at byte nLen.
    ''' </summary>
    Public Function fStrCut(ByVal Mystring As String, ByVal nLen As Integer) As String
        Dim myEncoding As Encoding
        Dim sBuf As String

        ' Nothing, empty text and any nLen below 1 all replace the input with the placeholder
        ' "---- " before it is measured.
        If Mystring Is Nothing Then Mystring = "---- " '2017/12/22

        If nLen < 1 Or Mystring.Length < 1 Then
            Mystring = "---- " '2017/10/28
        End If

        myEncoding = Encoding.GetEncoding("Shift_JIS")
        Dim myBuff() As Byte
        Dim byteCount As Integer = myEncoding.GetByteCount(Mystring)

        ' PadRight counts characters, so the target is reduced by the extra bytes of two-byte
        ' characters: "あい" is 4 bytes and 2 characters, so with nLen 6 it pads to 6-(4-2)=4
        ' characters, which is 6 bytes.
        If (byteCount <= nLen) Then
            Return Mystring.PadRight(nLen - (byteCount - Mystring.Length), " "c)
        Else
            myBuff = myEncoding.GetBytes(Mystring)
            ' Decodes only the first nLen bytes; with nLen 0 from the placeholder case, this
            ' yields an empty string.
            sBuf = myEncoding.GetString(myBuff, 0, nLen)

            ' A cut that falls inside a two-byte character can decode to a trailing null or '・'.
            ' Dropping one more byte and adding a space keeps the result at nLen bytes without the
            ' broken character.
            If sBuf.EndsWith(vbNullChar) Or sBuf.EndsWith("・") Then
                sBuf = myEncoding.GetString(myBuff, 0, nLen - 1) + " "

            End If

            Return sBuf

        End If

    End Function


    ''' <summary>
    ''' Returns the part before the first null character; for example, "ABC" &amp; vbNullChar &amp;
    ''' "xx" gives "ABC". A null in first position gives an empty string, and text with no null is
    ''' returned unchanged.
    ''' </summary>
    Public Function fNullCut(ByRef myString As String) As String
        Dim pos As Integer
        '文字列中にヌル文字 \0 が含まれる場合、ヌル文字以降を切り捨てます
        '2017/10/06
        pos = InStr(myString, vbNullChar)

        If (pos > 0) Then
            Return Left(myString, pos - 1)
        End If

        Return myString
    End Function

    Public Sub read_hdb_rec()
        ' Opens the file whose path is in hamlog_hdb_dir, stores its record count in recno and
        ' closes it again, so no handle stays open after the call; OpenResult keeps the open
        ' call's result.
        OpenResult = dbf_open(hamlog_hdb_dir, DbfHandle)
        recno = dbf_rcount(DbfHandle)
        dbf_close(DbfHandle)
    End Sub

End Module
