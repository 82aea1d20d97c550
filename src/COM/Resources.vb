Namespace COM.Resources

    Public Class strsSystem
        Public Const ADVERTENCIA As String = "Advertencia"
    End Class

    Namespace VALROLIX

        Public Class strsMessage
            ''' <summary>
            ''' Callers must supply the {0} placeholder's argument through String.Format.
            ''' </summary>
            Public Const ERROR_VALIDACION_CON_REGEX_STRSMESSAGE As String = "Error en la validación con expresión regular: {0}"
            Public Const EL_VALOR_NO_TIENE_UN_FORMATO_VALIDO_STRSMESSAGE As String = "El valor no tiene un formato válido: {0}"
        End Class

    End Namespace

End Namespace

Namespace COM.Proyectos.gc

    ''' <summary>Names and markers shared by the managed-control handlers.</summary>
    Public Class xConstantes
        ''' <summary>
        ''' These are Const values, which are copied into the code that uses them, so changing one
        ''' needs every user rebuilt.
        ''' </summary>
        Public Const z_Capital As String = "Capital"
        Public Const z_Interes As String = "Interes"
        ''' <summary>
        ''' One bar character, usable with String.Split or String.Join.
        ''' </summary>
        Public Const Pipes As String = "|"
        Public Const xOBJETO_SIMPLE As String = "ObjetoSimple"
        Public Const xOBJETO_GESTOR_CONTROLES As String = "GestorControles"
        Public Const IDENTIFICADOR_DE_NEGACION As String = "!"
    End Class

End Namespace
