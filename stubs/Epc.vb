' Stand-in for the maker's EPC library: EPC memory, its encodings, and the OMEGA128 encoding in a
' 128-bit format of the stand-in's own (a header word, then seven words of tag id).
Namespace NorthernApex.RFID.EPCglobal.TDS
''' <summary> The EPC words of a tag's EPC bank. </summary>
Public Class EPCMemory
    Protected mWords As UShort()

    Public Sub New(words As UShort())
        mWords = CType(words.Clone(), UShort())
    End Sub

    Public ReadOnly Property Words As UShort()
        Get
            Return mWords
        End Get
    End Property

    Public Overridable Function AsEPC() As EPCEncoding
        Return New EPCEncoding(mWords)
    End Function

    Public Overrides Function ToString() As String
        Return String.Concat(mWords.Select(Function(w) w.ToString("X4")))
    End Function
End Class

''' <summary> EPC memory read as an encoding; subclasses give the words a meaning. </summary>
Public Class EPCEncoding
    Inherits EPCMemory
    Implements ICloneable, IComparable

    Public Sub New(words As UShort())
        MyBase.New(words)
    End Sub

    Public Overrides Function AsEPC() As EPCEncoding
        Return Me
    End Function

    Public Function Clone() As Object Implements ICloneable.Clone
        Dim copy As EPCEncoding = CType(MemberwiseClone(), EPCEncoding)
        copy.mWords = CType(mWords.Clone(), UShort())
        Return copy
    End Function

    ''' <summary> Orders by the words; Nothing or another kind of object sorts first. </summary>
    Public Function CompareTo(other As Object) As Integer Implements IComparable.CompareTo
        Dim epc As EPCEncoding = TryCast(other, EPCEncoding)
        If epc Is Nothing Then Return 1
        Return NorthernApex.Utility.ArrayEx.Compare(mWords, epc.mWords, False)
    End Function
End Class
End Namespace

Namespace NorthernApex.CabineTRACK.Omega
Public Class OMEGA128
    Inherits NorthernApex.RFID.EPCglobal.TDS.EPCEncoding

    Private Const HeaderWord As UShort = &HE6A1
    Private Const WordCount As Integer = 8

    Public Sub New(tag As OMEGA128)
        MyBase.New(tag.Words)
    End Sub

    ''' <summary> A tag id of up to 28 hex digits, the seven words behind the header. </summary>
    Public Sub New(tagId As String)
        MyBase.New(ToWords(tagId))
    End Sub

    Private Shared Function ToWords(tagId As String) As UShort()
        Dim hex As String = tagId.Trim().PadLeft((WordCount - 1) * 4, "0"c)
        If hex.Length <> (WordCount - 1) * 4 Then Throw New ArgumentException("An OMEGA128 tag id has at most 28 hex digits.", NameOf(tagId))
        Dim words(WordCount - 1) As UShort
        words(0) = HeaderWord
        For i As Integer = 1 To WordCount - 1
            words(i) = Convert.ToUInt16(hex.Substring((i - 1) * 4, 4), 16)
        Next
        Return words
    End Function

    Private Shared Function IsOmega(words As UShort()) As Boolean
        Return words IsNot Nothing AndAlso words.Length = WordCount AndAlso words(0) = HeaderWord
    End Function

    ''' <summary> The memory as OMEGA128, or Nothing when it holds another (foreign) EPC. </summary>
    Public Shared Function CastTo(memory As NorthernApex.RFID.EPCglobal.TDS.EPCMemory) As OMEGA128
        If memory Is Nothing OrElse Not IsOmega(memory.Words) Then Return Nothing
        Return New OMEGA128(String.Concat(memory.Words.Skip(1).Select(Function(w) w.ToString("X4"))))
    End Function

    ''' <summary> Decodes EPC words; False and Nothing when they are not OMEGA128. </summary>
    Public Shared Function Decode(epc As UShort(), ByRef result As NorthernApex.RFID.EPCglobal.TDS.EPCEncoding) As Boolean
        result = CastTo(If(epc Is Nothing, Nothing, New NorthernApex.RFID.EPCglobal.TDS.EPCMemory(epc)))
        Return result IsNot Nothing
    End Function

    Public Function Matches(other As OMEGA128) As Boolean
        Return other IsNot Nothing AndAlso CompareTo(other) = 0
    End Function
End Class
End Namespace
