' Stand-in for the AutoCAD host (Autodesk.AutoCAD.Runtime): its exception, error codes and the
' command attribute that the host program looks for.
Namespace Autodesk.AutoCAD.Runtime

    ''' <summary>
    ''' The values here count up from zero in declaration order, so a status's number says nothing
    ''' about AutoCAD's own codes.
    ''' </summary>
    Public Enum ErrorStatus
        OK = 0
        KeyNotFound
        DeletedEntry
        WasErased
        NullObjectId
        WrongDatabase
        FileNotFound
        FileSharingViolation
    End Enum

    Public Class Exception
        Inherits System.Exception
        Private ReadOnly m_Status As ErrorStatus
        Public Sub New(ByVal status As ErrorStatus)
            ' The message is the bare member name, such as "WasErased", whereas AutoCAD's own
            ' exception reports the status with its e prefix, as "eWasErased".
            Me.New(status, status.ToString())
        End Sub
        Public Sub New(ByVal status As ErrorStatus, ByVal message As String)
            MyBase.New(message)
            m_Status = status
        End Sub
        Public ReadOnly Property ErrorStatus As ErrorStatus
            Get
                Return m_Status
            End Get
        End Property
    End Class

    <AttributeUsage(AttributeTargets.Method)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public Sub New(ByVal globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

End Namespace
