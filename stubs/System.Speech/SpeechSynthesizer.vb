' Stand-in for System.Speech.Synthesis.SpeechSynthesizer, which Mono lacks: Module1 creates one
' shared instance, and nothing in the program calls it, so it holds nothing and speaks nothing.
Namespace System.Speech.Synthesis
    Public Class SpeechSynthesizer
    End Class
End Namespace
