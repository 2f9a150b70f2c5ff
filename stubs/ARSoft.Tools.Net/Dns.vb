' Stand-in for ARSoft.Tools.Net (NuGet serves it for net6.0 alone): only the members the client
' calls. Each lookup is handed on to DnsClient, which asks this machine's resolver.
Imports DnsClient

Namespace Dns

    Public Enum RecordType
        Txt = QueryType.TXT
    End Enum

    Public Enum RecordClass
        INet = QueryClass.IN
    End Enum

    Public Class TxtRecord
        ' The record's strings joined, as one text.
        Public Property TextData As String
    End Class

    Public Class DnsStubResolver

        Public Function Resolve(Of T As TxtRecord)(ByVal name As String, ByVal type As RecordType, ByVal recordClass As RecordClass) As List(Of T)
            Dim response = New LookupClient().Query(name, CType(type, QueryType), CType(recordClass, QueryClass))
            Return response.Answers.TxtRecords().Select(Function(record) CType(CObj(New TxtRecord With {.TextData = String.Concat(record.Text)}), T)).ToList()
        End Function

    End Class

End Namespace
