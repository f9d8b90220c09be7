' Stand-in for the Windows speech recognizer: standard input stands in for the microphone. Each line
' that is one of the loaded grammar's words is recognized, and the event is raised on the thread
' that made the recognizer (through its SynchronizationContext); other lines are ignored.
Namespace System.Speech.Recognition

    Public Class RecognitionResult
        Public ReadOnly Property Text As String

        Friend Sub New(text As String)
            Me.Text = text
        End Sub
    End Class

    Public Class RecognitionEventArgs
        Inherits EventArgs

        Public ReadOnly Property Result As RecognitionResult

        Friend Sub New(result As RecognitionResult)
            Me.Result = result
        End Sub
    End Class

    Public Class Grammar
        Friend ReadOnly Words As List(Of String)

        Public Sub New(srgsDocument As SrgsGrammar.SrgsDocument)
            Words = srgsDocument.Root.Words
        End Sub
    End Class

    Public Class SpeechRecognizer
        Private ReadOnly context As SynchronizationContext = SynchronizationContext.Current
        Private ReadOnly words As New HashSet(Of String)
        Private listener As Thread

        Public Event SpeechRecognized(sender As Object, e As RecognitionEventArgs)

        Public Sub LoadGrammar(grammar As Grammar)
            SyncLock words
                words.UnionWith(grammar.Words)
            End SyncLock
            If listener Is Nothing Then
                listener = New Thread(AddressOf Listen) With {.IsBackground = True}
                listener.Start()
            End If
        End Sub

        Private Sub Listen()
            Dim line As String = Console.In.ReadLine()
            Do While line IsNot Nothing
                Dim text As String = line.Trim()
                Dim known As Boolean
                SyncLock words
                    known = words.Contains(text)
                End SyncLock
                If known Then
                    Dim e As New RecognitionEventArgs(New RecognitionResult(text))
                    If context Is Nothing Then
                        RaiseEvent SpeechRecognized(Me, e)
                    Else
                        context.Post(Sub() RaiseEvent SpeechRecognized(Me, e), Nothing)
                    End If
                End If
                line = Console.In.ReadLine()
            Loop
        End Sub
    End Class

End Namespace

Namespace System.Speech.Recognition.SrgsGrammar

    Public Class SrgsOneOf
        Friend ReadOnly Words As String()

        Public Sub New(ParamArray alternateItems As String())
            Words = alternateItems
        End Sub
    End Class

    Public Class SrgsRule
        Friend ReadOnly Words As New List(Of String)

        ''' <summary>
        ''' The id is dropped in this stub, unlike System.Speech, whose SrgsRule keeps it as Id.
        ''' </summary>
        Public Sub New(id As String)
        End Sub

        ''' <summary>
        ''' Alternatives are flattened into one word list here, so each word of two added SrgsOneOf
        ''' matches alone, where System.Speech expects one from each in sequence.
        ''' </summary>
        Public Sub Add(oneOf As SrgsOneOf)
            Words.AddRange(oneOf.Words)
        End Sub
    End Class

    Public Class SrgsDocument
        Public ReadOnly Property Rules As New List(Of SrgsRule)
        Public Property Root As SrgsRule
    End Class

End Namespace
