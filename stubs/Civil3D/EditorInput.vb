' Stand-in for AutoCAD's command line (Autodesk.AutoCAD.EditorInput) and object ids: messages go to
' the host's standard output; an entity pick prints its prompt and reads the picked object's name
' from the host's standard input (end of input cancels the pick).
Imports Autodesk.AutoCAD.DatabaseServices

Namespace Autodesk.AutoCAD.DatabaseServices

    ''' <summary>The id of a drawing object; OldIdPtr is the id the COM objects give as ObjectId.</summary>
    Public Structure ObjectId
        Public ReadOnly Property OldIdPtr As IntPtr

        Friend Sub New(ByVal id As Integer)
            OldIdPtr = New IntPtr(id)
        End Sub
    End Structure

End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices

    Partial Public Class Document
        Public ReadOnly Property Editor As Autodesk.AutoCAD.EditorInput.Editor
            Get
                Return New Autodesk.AutoCAD.EditorInput.Editor(Me)
            End Get
        End Property
    End Class

End Namespace

Namespace Autodesk.AutoCAD.EditorInput

    Public Enum PromptStatus
        Cancel = -5002
        OK = 5100
    End Enum

    Public Class PromptEntityOptions
        Friend ReadOnly AllowedClasses As New List(Of KeyValuePair(Of Type, Boolean))

        Public Sub New(ByVal message As String)
            Me.Message = message
        End Sub

        Public Property Message As String
        Friend RejectMessage As String = ""

        Public Sub SetRejectMessage(ByVal message As String)
            RejectMessage = message
        End Sub

        ''' <summary>Only objects of the class (or, unless exactMatch, a class derived from it) are accepted.</summary>
        Public Sub AddAllowedClass(ByVal type As Type, ByVal exactMatch As Boolean)
            AllowedClasses.Add(New KeyValuePair(Of Type, Boolean)(type, exactMatch))
        End Sub

        Friend Function Allows(ByVal cls As Type) As Boolean
            If AllowedClasses.Count = 0 Then Return True
            If cls Is Nothing Then Return False
            For Each a As KeyValuePair(Of Type, Boolean) In AllowedClasses
                If cls Is a.Key OrElse (Not a.Value AndAlso a.Key.IsAssignableFrom(cls)) Then Return True
            Next
            Return False
        End Function
    End Class

    Public Class PromptEntityResult
        Public ReadOnly Property Status As PromptStatus
        Public ReadOnly Property ObjectId As ObjectId

        Friend Sub New(ByVal status As PromptStatus, ByVal id As ObjectId)
            Me.Status = status
            Me.ObjectId = id
        End Sub
    End Class

    Public Class Editor
        Private ReadOnly _doc As Autodesk.AutoCAD.ApplicationServices.Document

        Friend Sub New(ByVal doc As Autodesk.AutoCAD.ApplicationServices.Document)
            _doc = doc
        End Sub

        Public Sub WriteMessage(ByVal message As String, ByVal ParamArray parameter As Object())
            Console.Write(String.Format(message, parameter))
        End Sub

        ''' <summary>
        ''' Prints the prompt and reads the name of the picked object from standard input. An object
        ''' of a class the options do not allow gets the reject message, a name nothing in the drawing
        ''' has gets "*Invalid selection*", and the prompt comes again. End of input or an empty line
        ''' cancels.
        ''' </summary>
        Public Function GetEntity(ByVal options As PromptEntityOptions) As PromptEntityResult
            Do
                Console.Write(options.Message)
                Dim line As String = Console.ReadLine()
                If line Is Nothing OrElse line.Trim() = "" Then
                    Console.WriteLine()
                    Return New PromptEntityResult(PromptStatus.Cancel, Nothing)
                End If
                Console.WriteLine(line)

                Dim cls As Type = Nothing
                Dim id As Integer
                If Not FindEntity(line.Trim(), cls, id) Then
                    Console.WriteLine("*Invalid selection*")
                ElseIf Not options.Allows(cls) Then
                    Console.WriteLine(options.RejectMessage)
                Else
                    Return New PromptEntityResult(PromptStatus.OK, New ObjectId(id))
                End If
            Loop
        End Function

        ''' <summary>
        ''' The drawing object of the name: a corridor (class Corridor) or an alignment (a class
        ''' the stand-in does not name).
        ''' </summary>
        Private Function FindEntity(ByVal name As String, ByRef cls As Type, ByRef id As Integer) As Boolean
            Dim roadway As Autodesk.AECC.Interop.UiRoadway.AeccRoadwayDocument = Autodesk.AECC.Interop.UiLand.AeccDocument.Of(_doc)
            For Each oCorridor As Autodesk.AECC.Interop.Roadway.AeccCorridor In roadway.Corridors
                If oCorridor.Name = name Then
                    cls = GetType(Autodesk.Civil.DatabaseServices.Corridor)
                    id = oCorridor.ObjectId
                    Return True
                End If
            Next
            Return _doc.Drawing.FindAlignment(name) IsNot Nothing
        End Function
    End Class

End Namespace
