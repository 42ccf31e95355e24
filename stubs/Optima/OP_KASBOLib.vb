' Stand-in for the ERP's COM API, namespace OP_KASBOLib: the document numerator.
Namespace OP_KASBOLib

    Public Class Numerator
        Public Property DefinicjaDokumentu As Object
        Public Property Rejestr As String = ""
    End Class

End Namespace
