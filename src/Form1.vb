' Runs an animated on-screen character that speaks the laptop battery state, read through WMI's
' Win32_Battery class. Loading the form shows the character, plays a greeting and starts Timer1.
' From then on Timer1 and Timer2 hand control to each other, each starting the other after its own
' reading. The two handlers share the class fields: each tick compares its reading against the
' other timer's last one and speaks only when something changed.
Option Explicit On

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports AgentObjects
Imports System.Runtime.InteropServices

Imports System.Management
Imports System.IO

Public Class Form1

    Private objBatteria As Management.ManagementObjectSearcher
    Private objMgmt As Management.ManagementObject
    Private Character As IAgentCtlCharacter
    ''' <summary>
    ''' Written only by Timer1; Timer2 compares its own status reading against this value.
    ''' </summary>
    Private StatoBatteriaNumeri As String
    ''' <summary>
    ''' Written only by Timer2 despite the name; it is Nothing until Timer2 first reads a battery.
    ''' </summary>
    Private StatoBatteriaNumeriPrec As String
    ''' <summary>
    ''' Written only by Timer2; Timer1 copies it into PercentualeCaricaPrec at the start of each
    ''' cycle.
    ''' </summary>
    Private PercentualeCarica As String
    Private PercentualeCaricaPrec As String
    Private StatoBatteriaParole As String
    ''' <summary>
    ''' Read once when the form is created, and spoken in the greeting and in the low-charge
    ''' warning.
    ''' </summary>
    Private NomeUtente As String = My.User.CurrentPrincipal.Identity.Name

    Public Sub New()
        MyBase.New()

        'Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim CharFile As String
        CharFile = "C:\WINDOWS\msagent\chars\merlin.acs"

        Try
            ' If loading or showing fails, the form closes and the handler exits before Timer1
            ' starts, so neither timer ever runs and Character stays Nothing.
            AgtAgent.Characters.Load("CharacterID", CharFile)
            Character = AgtAgent.Characters("CharacterID")
            Character.LanguageID = &H410
            Character.Show()
        Catch er As Exception
            MessageBox.Show("Descrizione errore: " & er.Message, "Errore", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.Close()
            Exit Sub
        End Try

        ' The character walks along y = 640 from x = 0 to x = 1100 before it speaks the greeting
        ' lines.
        Character.MoveTo(0, 640)
        Character.MoveTo(1100, 640)
        Character.Speak("Ciao " & NomeUtente & " sono Merlino, sono stato creato da Marco-77!!!!")
        Character.Speak("Sono ancora una Beta, non sono ancora sviluppato completamente!!!!")
        Character.Speak("Sono il tuo assistente virtuale, riguardo il reparto energetico del tuo PC Notebook!!!!")
        Character.Speak("Ti informerò sullo stato della Batteria e se è in carica o meno!!!!")

        Timer1.Start()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' A new searcher is built on each tick, so every query returns fresh readings.
        objBatteria = New Management.ManagementObjectSearcher("SELECT * FROM Win32_Battery")
        Try
            ' Every battery instance writes the same fields, so with more than one battery the
            ' last instance's values are what the next tick compares against.
            For Each objMgmt In objBatteria.Get()

                ' Timer2's last reading is kept as the "previous" charge, or this reading on the first
                ' tick. Timer2 compares its own reading against it.
                PercentualeCaricaPrec = If(PercentualeCarica, objMgmt("EstimatedChargeRemaining").ToString)
                StatoBatteriaNumeri = objMgmt("BatteryStatus").ToString

                ' On the first tick the previous status is Nothing, which VB treats as "", so a
                ' reading of "2" differs and is announced.
                If StatoBatteriaNumeri <> StatoBatteriaNumeriPrec Then

                    ' Codes 1 to 11 are the standard BatteryStatus values; any other code keeps
                    ' the phrase from the last announcement.
                    If StatoBatteriaNumeri = "1" Then StatoBatteriaParole = "'Non collegata alla rete elettrica'"
                    If StatoBatteriaNumeri = "2" Then StatoBatteriaParole = "'Collegata alla rete elettrica'"
                    If StatoBatteriaNumeri = "3" Then StatoBatteriaParole = "'Livello massimo di carica'"
                    If StatoBatteriaNumeri = "4" Then StatoBatteriaParole = "'Livello basso di carica'"
                    If StatoBatteriaNumeri = "5" Then StatoBatteriaParole = "'Livello critico di carica'"
                    If StatoBatteriaNumeri = "6" Then StatoBatteriaParole = "'In Caricamento'"
                    If StatoBatteriaNumeri = "7" Then StatoBatteriaParole = "'In caricamento, livello alto di carica'"
                    If StatoBatteriaNumeri = "8" Then StatoBatteriaParole = "'In caricamento, livello basso di carica'"
                    If StatoBatteriaNumeri = "9" Then StatoBatteriaParole = "'In caricamento, livello critico di carica'"
                    If StatoBatteriaNumeri = "10" Then StatoBatteriaParole = "'Stato non definito'"
                    If StatoBatteriaNumeri = "11" Then StatoBatteriaParole = "'Livello parziale di carica'"

                    Character.Speak("Lo stato della Batteria è " & StatoBatteriaParole & "!!!!")
                End If

            Next
        Catch er As Exception
            ' Only Timer1 stops here; Timer2 is still started below, so polling continues.
            Timer1.Stop()
            MessageBox.Show(er.ToString, "Errore eccezione non gestita", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' This runs after every tick, whether or not the query failed; Timer2 stops Timer1 when it
        ' fires.
        Timer2.Start()

    End Sub

    ''' <summary>
    ''' Timer1 is restarted from inside the loop and after a failed reading. With no Win32_Battery
    ''' instance, this timer keeps ticking and Timer1 stays stopped.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        ' Stopping Timer1 first keeps the two handlers from firing alternately at the same time.
        Timer1.Stop()

        objBatteria = New Management.ManagementObjectSearcher("SELECT * FROM Win32_Battery")
        Try
            For Each objMgmt In objBatteria.Get()

                PercentualeCarica = objMgmt("EstimatedChargeRemaining").ToString
                ' This status becomes the "previous" value that Timer1 compares its next reading
                ' against.
                StatoBatteriaNumeriPrec = objMgmt("BatteryStatus").ToString

                ' Speaks only if the status moved since Timer1's reading.
                If StatoBatteriaNumeriPrec <> StatoBatteriaNumeri Then

                    If StatoBatteriaNumeriPrec = "1" Then StatoBatteriaParole = "'Non collegata alla rete elettrica'"
                    If StatoBatteriaNumeriPrec = "2" Then StatoBatteriaParole = "'Collegata alla rete elettrica'"
                    If StatoBatteriaNumeriPrec = "3" Then StatoBatteriaParole = "'Livello massimo di carica'"
                    If StatoBatteriaNumeriPrec = "4" Then StatoBatteriaParole = "'Livello basso di carica'"
                    If StatoBatteriaNumeriPrec = "5" Then StatoBatteriaParole = "'Livello critico di carica'"
                    If StatoBatteriaNumeriPrec = "6" Then StatoBatteriaParole = "'In Caricamento'"
                    If StatoBatteriaNumeriPrec = "7" Then StatoBatteriaParole = "'In caricamento, livello alto di carica'"
                    If StatoBatteriaNumeriPrec = "8" Then StatoBatteriaParole = "'In caricamento, livello basso di carica'"
                    If StatoBatteriaNumeriPrec = "9" Then StatoBatteriaParole = "'In caricamento, livello critico di carica'"
                    If StatoBatteriaNumeriPrec = "10" Then StatoBatteriaParole = "'Stato non definito'"
                    If StatoBatteriaNumeriPrec = "11" Then StatoBatteriaParole = "'Livello parziale di carica'"

                    Character.Speak("Lo stato della Batteria è " & StatoBatteriaParole & "!!!!")
                End If

                ' True only when the charge changed since Timer2's last reading, or on the first cycle
                ' since Timer1's.
                If PercentualeCarica <> PercentualeCaricaPrec Then
                    Character.Speak("La percentuale di carica della Batteria rimasta è " & PercentualeCarica & "!!!!")

                    ' Val reads the leading number of the string: "25" gives 25 and triggers the
                    ' warning, while "30" does not.
                    If Val(PercentualeCarica) < 30 Then
                        Character.Speak(NomeUtente & " la percentuale di carica della Batteria rimasta è inferiore al 10%, se devi continuare a lavorare ti consiglio di collegarti alla rete elettrica o sostituire la batteria del tuo Pc NoteBook o spegnere il Pc per evitare la perdita di file!!!!")
                    End If
                End If

                ' Control goes back to Timer1 only after a battery has been read.
                Timer1.Start()
                Timer2.Stop()

            Next
        Catch er As Exception
            Timer2.Stop()
            MessageBox.Show(er.ToString, "Errore eccezione non gestita", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Timer1 is restarted after the error, so the cycle keeps going.
            Timer1.Start()
        End Try


    End Sub


End Class
