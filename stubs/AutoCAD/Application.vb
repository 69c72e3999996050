' Stand-in for the AutoCAD host (Autodesk.AutoCAD.ApplicationServices and .EditorInput): the
' document manager with its active document, and an editor whose prompts are printed to standard
' output and answered from standard input ("x,y[,z]" for a point, a hexadecimal handle for an
' entity, a number; an empty line gives None where allowed; end of input or "cancel" gives Cancel).
Imports System.Globalization
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.Geometry

Namespace Autodesk.AutoCAD.ApplicationServices

    Public NotInheritable Class Application
        Private Shared ReadOnly m_Documents As New DocumentCollection
        Private Shared ReadOnly m_AcadApp As New Interop.AcadApplication

        Public Shared ReadOnly Property DocumentManager As DocumentCollection
            Get
                Return m_Documents
            End Get
        End Property

        ''' <summary>The COM-style application object.</summary>
        Public Shared ReadOnly Property AcadApplication As Object
            Get
                Return m_AcadApp
            End Get
        End Property
    End Class

    Public Class DocumentCollection
        Public Property MdiActiveDocument As Document

        ''' <summary>Reads the drawing file in whole and makes it the active document, which can then
        ''' be saved back to its file.</summary>
        Public Function Open(ByVal fileName As String) As Document
            Dim db As New Database(False, False)
            db.ReadDwgFile(fileName, IO.FileShare.ReadWrite, True, Nothing)
            db.CloseInput(True)
            MdiActiveDocument = New Document(db, fileName)
            Return MdiActiveDocument
        End Function
    End Class

    Public Class Document
        Public ReadOnly Property Database As Database
        Public ReadOnly Property Name As String
        Public ReadOnly Property Editor As EditorInput.Editor
        Friend Sub New(ByVal db As Database, ByVal name As String)
            Database = db
            Me.Name = name
            Editor = New EditorInput.Editor(Me)
        End Sub
    End Class

End Namespace

Namespace Autodesk.AutoCAD.EditorInput

    ''' <summary>
    ''' Only four statuses are defined here. AutoCAD's PromptStatus also has Keyword and other
    ''' members, so code that checks for a keyword answer cannot be run against this stub.
    ''' </summary>
    Public Enum PromptStatus
        None = 5000
        OK = 5100
        Cancel = -5002
        [Error] = -5001
    End Enum

    Public Class PromptOptions
        Public Property Message As String
        Public Property AllowNone As Boolean
        Public Sub New(ByVal message As String)
            Me.Message = message
        End Sub
    End Class

    Public Class PromptPointOptions
        Inherits PromptOptions
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptEntityOptions
        Inherits PromptOptions
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptDoubleOptions
        Inherits PromptOptions
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class PromptResult
        Public ReadOnly Property Status As PromptStatus
        Friend Sub New(ByVal status As PromptStatus)
            Me.Status = status
        End Sub
    End Class

    Public Class PromptPointResult
        Inherits PromptResult
        Public ReadOnly Property Value As Point3d
        Friend Sub New(ByVal status As PromptStatus, ByVal value As Point3d)
            MyBase.New(status)
            Me.Value = value
        End Sub
    End Class

    ''' <summary>
    ''' Unlike AutoCAD's PromptEntityResult, this one has no PickedPoint, because the entity is
    ''' named by its handle rather than picked on screen.
    ''' </summary>
    Public Class PromptEntityResult
        Inherits PromptResult
        Public ReadOnly Property ObjectId As ObjectId
        Friend Sub New(ByVal status As PromptStatus, ByVal id As ObjectId)
            MyBase.New(status)
            ObjectId = id
        End Sub
    End Class

    Public Class PromptDoubleResult
        Inherits PromptResult
        Public ReadOnly Property Value As Double
        Friend Sub New(ByVal status As PromptStatus, ByVal value As Double)
            MyBase.New(status)
            Me.Value = value
        End Sub
    End Class

    Public Class Editor
        Private ReadOnly m_Document As ApplicationServices.Document
        Friend Sub New(ByVal doc As ApplicationServices.Document)
            m_Document = doc
        End Sub

        Public Sub WriteMessage(ByVal message As String)
            Console.Write(message)
        End Sub

        ''' <summary>Prints the prompt and reads answers until the parser accepts one; Nothing
        ''' means end of input or "cancel", "" an empty line where None is allowed.</summary>
        Private Function Ask(ByVal opts As PromptOptions, ByVal accept As Func(Of String, Boolean)) As String
            Do
                Console.Write(opts.Message.TrimStart(ControlChars.Cr, ControlChars.Lf))
                Dim line As String = Console.ReadLine()
                If line Is Nothing OrElse line.Trim().ToLowerInvariant() = "cancel" Then Return Nothing
                line = line.Trim()
                If line = "" AndAlso opts.AllowNone Then Return ""
                If line <> "" AndAlso accept(line) Then Return line
                Console.WriteLine("Invalid input.")
            Loop
        End Function

        Private Shared Function Status(ByVal answer As String) As PromptStatus
            Return If(answer Is Nothing, PromptStatus.Cancel, If(answer = "", PromptStatus.None, PromptStatus.OK))
        End Function

        Public Function GetPoint(ByVal options As PromptPointOptions) As PromptPointResult
            Dim p As Point3d
            Dim a As String = Ask(options, Function(s)
                                               Try
                                                   p = Geo.ParsePoint(s)
                                                   Return True
                                               Catch
                                                   Return False
                                               End Try
                                           End Function)
            Return New PromptPointResult(Status(a), p)
        End Function

        ''' <summary>
        ''' The entity is chosen by typing its handle in hexadecimal, where AutoCAD lets the user
        ''' pick on screen. An unknown or erased handle is refused and the prompt is shown again.
        ''' </summary>
        Public Function GetEntity(ByVal options As PromptEntityOptions) As PromptEntityResult
            Dim id As ObjectId = ObjectId.Null
            Dim a As String = Ask(options, Function(s)
                                               Dim h As Long
                                               If Not Long.TryParse(s, NumberStyles.HexNumber, CultureInfo.InvariantCulture, h) Then Return False
                                               id = m_Document.Database.GetObjectId(False, New Handle(h), 0)
                                               Return Not id.IsNull AndAlso Not id.Open().IsErased
                                           End Function)
            Return New PromptEntityResult(Status(a), If(a = "", ObjectId.Null, id))
        End Function

        Public Function GetDouble(ByVal options As PromptDoubleOptions) As PromptDoubleResult
            Dim v As Double
            Dim a As String = Ask(options, Function(s) Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, v))
            Return New PromptDoubleResult(Status(a), v)
        End Function
    End Class

End Namespace
