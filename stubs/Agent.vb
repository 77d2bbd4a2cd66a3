' Stand-in for Microsoft Agent (the ActiveX control agentctl.dll and its interop assemblies
' AgentObjects and AxAgentObjects), a Windows COM host program that draws and voices the character.
' It is not rebuilt: it draws and voices nothing, and writes each request it is given to standard
' output, one line each, so that whoever runs the program reads what the character does.

Imports System.Collections.Generic

Namespace Global.AxAgentObjects

    ''' <summary>The control that Form1 hosts. It holds the loaded characters.</summary>
    Public Class AxAgent
        Inherits System.Windows.Forms.Control
        Implements System.ComponentModel.ISupportInitialize

        Public Property OcxState As System.Windows.Forms.AxHost.State

        Public ReadOnly Property Characters As New AgentObjects.AgentCtlCharacters

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace

Namespace Global.AgentObjects

    Public Interface IAgentCtlCharacter
        Property LanguageID As Integer
        Sub Show()
        Sub MoveTo(ByVal x As Integer, ByVal y As Integer)
        Sub Speak(ByVal text As String)
    End Interface

    ''' <summary>The characters loaded into the control, each kept under its id.</summary>
    Public Class AgentCtlCharacters
        Private ReadOnly loaded As New Dictionary(Of String, IAgentCtlCharacter)

        ''' <summary>Makes a character and keeps it under id. No file is read: nothing is drawn.</summary>
        Public Sub Load(ByVal id As String, ByVal file As String)
            loaded(id) = New AgentCtlCharacter
        End Sub

        Default Public ReadOnly Property Item(ByVal id As String) As IAgentCtlCharacter
            Get
                Return loaded(id)
            End Get
        End Property
    End Class

    Public Class AgentCtlCharacter
        Implements IAgentCtlCharacter

        Public Property LanguageID As Integer Implements IAgentCtlCharacter.LanguageID

        Public Sub Show() Implements IAgentCtlCharacter.Show
            Console.WriteLine("Show")
        End Sub

        Public Sub MoveTo(ByVal x As Integer, ByVal y As Integer) Implements IAgentCtlCharacter.MoveTo
            Console.WriteLine("MoveTo " & x & "," & y)
        End Sub

        Public Sub Speak(ByVal text As String) Implements IAgentCtlCharacter.Speak
            Console.WriteLine(text)
        End Sub
    End Class

End Namespace
