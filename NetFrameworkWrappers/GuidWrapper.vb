''' <summary>
''' Creates one random GUID per instance at construction; every read of GuidValue returns that same
''' value as a hyphenated string.
''' </summary>
<ComClass(GuidWrapper.ClassId, GuidWrapper.InterfaceId, GuidWrapper.EventsId)> _
Public Class GuidWrapper

    Public Const ClassId As String = "7CBE5DB5-8A77-4AAC-AFDC-87F85F33CE66"
    Public Const InterfaceId As String = "66185281-EB77-4FD2-92F3-FAA8D9A7B9EC"
    Public Const EventsId As String = "6E42A94A-062E-4F64-B6B8-BC1A814D893F"

    Private m_guid As Guid = Guid.NewGuid()

    Public ReadOnly Property GuidValue As String
        Get
            Return m_guid.ToString()
        End Get
    End Property

End Class
