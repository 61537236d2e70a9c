' Replacement of the maker's framework (lbDataAccessHelper), written from the library's callers.
Imports System.IO

Namespace lbDataAccessHelper.lbnUtilities

    ''' <summary>
    ''' Eight Boolean flags packed into one byte, as stored in the BitArray1..5 columns.
    ''' </summary>
    Public Class MyBitArray
        Private m_Value As Byte = 0

        Public Sub New()
        End Sub

        Public Sub New(ByVal bValue As Byte)
            m_Value = bValue
        End Sub

        ''' <summary>Bit i (0 = lowest) of the byte.</summary>
        Default Public Property Item(ByVal i As Integer) As Boolean
            Get
                Return (m_Value And (1 << i)) <> 0
            End Get
            Set(ByVal value As Boolean)
                If value Then
                    m_Value = CByte(m_Value Or (1 << i))
                Else
                    m_Value = CByte(m_Value And Not (1 << i) And &HFF)
                End If
            End Set
        End Property

        Public Property ByteValue() As Byte
            Get
                Return m_Value
            End Get
            Set(ByVal value As Byte)
                m_Value = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' A private binary file at GetFilename(): Load opens a reader and hands it to ReadAll, Save
    ''' writes the whole file through WriteAll.
    ''' </summary>
    Public MustInherit Class CBinaryFileBase
        Public MustOverride Function GetFilename() As String
        Public MustOverride Function ReadAll(ByVal rd As BinaryReader) As Boolean
        Public MustOverride Function WriteAll(ByVal wt As BinaryWriter) As Boolean

        ''' <summary>False when the file is missing or cannot be read.</summary>
        Public Overridable Function Load() As Boolean
            Dim sFile As String = GetFilename()
            If Not File.Exists(sFile) Then Return False
            Try
                Using rd As New BinaryReader(File.OpenRead(sFile))
                    ReadAll(rd)
                End Using
                Return True
            Catch ex As IOException
                Return False
            End Try
        End Function

        Public Overridable Function Save() As Boolean
            Try
                Using wt As New BinaryWriter(File.Create(GetFilename()))
                    WriteAll(wt)
                End Using
                Return True
            Catch ex As IOException
                Return False
            Catch ex As UnauthorizedAccessException
                Return False
            End Try
        End Function
    End Class

    ''' <summary>A BinaryWriter over a growing MemoryStream; GetBuffer returns exactly the bytes written.</summary>
    Public Class lbcMemoryWriter
        Implements IDisposable
        Private m_Stream As MemoryStream
        Private m_Writer As BinaryWriter

        Public Sub New(ByVal nInitialCapacity As Integer)
            m_Stream = New MemoryStream(nInitialCapacity)
            m_Writer = New BinaryWriter(m_Stream)
        End Sub

        Public Function GetBinWriter() As BinaryWriter
            Return m_Writer
        End Function

        Public Function GetBuffer() As Byte()
            m_Writer.Flush()
            Return m_Stream.ToArray()
        End Function

        Public Sub CloseAndFlush()
            If m_Writer Is Nothing Then Exit Sub
            m_Writer.Flush()
            m_Writer.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_Writer IsNot Nothing Then m_Writer.Close()
            m_Writer = Nothing
            m_Stream = Nothing
        End Sub
    End Class

    ''' <summary>A BinaryReader over a byte array. Close after Dispose does nothing.</summary>
    Public Class lbcMemoryReader
        Implements IDisposable
        Private m_Reader As BinaryReader

        Public Sub New(ByVal bytes As Byte())
            m_Reader = New BinaryReader(New MemoryStream(bytes, False))
        End Sub

        Public Function GetBinReader() As BinaryReader
            Return m_Reader
        End Function

        Public Sub Close()
            If m_Reader IsNot Nothing Then m_Reader.Close()
            m_Reader = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    ''' <summary>
    ''' Pinyin initials of Chinese text (product ShortCut): each GB2312 level-1 character maps to its
    ''' initial letter by code range; letters and digits are kept (upper case), other characters dropped.
    ''' </summary>
    Public NotInheritable Class ChineseSpell
        ' First GB2312 code (hi*256+lo) of each initial, in order; the last entry ends the table.
        Private Shared ReadOnly s_Starts As Integer() = {45217, 45253, 45761, 46318, 46826, 47010, 47297, _
            47614, 48119, 49062, 49324, 49896, 50371, 50614, 50622, 50906, 51387, 51446, 52218, 52698, _
            52980, 53689, 54481, 55290}
        Private Const C_Letters As String = "ABCDEFGHJKLMNOPQRSTWXYZ"
        Private Shared s_Encoding As System.Text.Encoding

        Public Shared Function GetChsSpell(ByVal sText As String) As String
            Dim sb As New System.Text.StringBuilder
            If s_Encoding Is Nothing Then s_Encoding = System.Text.Encoding.GetEncoding(936)
            For Each c As Char In If(sText, "")
                If AscW(c) < 128 Then
                    If Char.IsLetterOrDigit(c) Then sb.Append(Char.ToUpperInvariant(c))
                    Continue For
                End If
                Dim b As Byte() = s_Encoding.GetBytes(c)
                If b.Length < 2 Then Continue For
                Dim nCode As Integer = CInt(b(0)) * 256 + b(1)
                For i As Integer = 0 To C_Letters.Length - 1
                    If nCode >= s_Starts(i) AndAlso nCode < s_Starts(i + 1) Then
                        sb.Append(C_Letters(i))
                        Exit For
                    End If
                Next
            Next
            Return sb.ToString()
        End Function
    End Class

End Namespace
