' Stand-in for Microsoft.VisualBasic.Compatibility.VB6.FixedLengthString (the VB6 compatibility
' library is not to be had here): a text of fixed length, padded with spaces or cut.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Class FixedLengthString
        Private m_iLength As Integer
        Private m_sValue As String

        Public Sub New(ByVal iLength As Integer)
            m_iLength = iLength
            m_sValue = New String(ChrW(0), iLength)
        End Sub

        Public Property Value As String
            Get
                Return m_sValue
            End Get
            Set(ByVal sValue As String)
                If sValue Is Nothing Then sValue = ""
                If sValue.Length > m_iLength Then
                    m_sValue = sValue.Substring(0, m_iLength)
                Else
                    m_sValue = sValue.PadRight(m_iLength)
                End If
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return m_sValue
        End Function
    End Class

End Namespace
