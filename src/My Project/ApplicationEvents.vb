Namespace My

    Partial Friend Class MyApplication

        ' Under Mono the default GDI text renderer draws no text in a bordered AutoSize label, such
        ' as frmMain's status; the GDI+ renderer draws it on every runtime.
        Protected Shared Shadows ReadOnly Property UseCompatibleTextRendering() As Boolean
            Get
                Return True
            End Get
        End Property

    End Class

End Namespace
