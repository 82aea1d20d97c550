' Two shared checks reach into a late-bound book object through CallByName, taking member names
' from StringLookup.dc, so neither depends on the book's compile-time type. One compares a value
' held on the book with a row fetched from the system database by two codes, and refuses when they
' differ. The other queries the citizen web service by an ID value and writes the returned person
' data back into the book. Both report exceptions in a message box and then return False, the
' default Boolean when a function leaves through Catch.
Imports System.Net.Mail
Imports LORVAVEX.MINETRA.WSFacturacion
Imports LORVAVEX.PROCNASA.DataAccess
Imports LORVAVEX.PROCNASA.GLOBAL
Imports LORVAVEX.PROCNASA.Utils
Imports System.Drawing.Printing
Imports LORVAVEX.PROCNASA
Imports System.ServiceModel
Imports System.ServiceModel.Description
Imports System.ServiceModel.Security
Imports System.Xml.Serialization
Imports System.Math

Partial Public Class xBook

    ''' <summary>
    ''' Returns True when the book member is Nothing, when either code is blank, or when no row is
    ''' found. Only a found row whose trimmed value differs from the book's current value yields
    ''' False, after a message showing both codes and the stored value.
    ''' </summary>
    Private Shared Function ValidateUserAccess(ByVal book As Object, ByVal sender As Object) As Boolean
        Try
            If CallByName(book, StringLookup.dc(-53283274), CallType.Get) IsNot Nothing Then
                Dim dtDatos As DataTable
                Dim codigo1, codigo2, valorBD As String
                ' Three chained property reads walk down from the book to the value being checked.
                ' This value is not trimmed, unlike the codes and the stored value.
                Dim valorActual As String = CStr(CallByName(CallByName(CallByName(book, StringLookup.dc(-53281069), CallType.Get), StringLookup.dc(-53281053), CallType.Get), StringLookup.dc(-53282243), CallType.Get))
                codigo1 = CallByName(CallByName(book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53325859)).ToString.Trim
                codigo2 = CallByName(CallByName(book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53326807)).ToString.Trim
                If codigo1 <> String.Empty And codigo2 <> String.Empty Then
                    ' Each single quote is doubled before the code is spliced into the SQL text,
                    ' so a code of A'B is sent as A''B.
                    dtDatos = SqlHelper.ExecuteDatatable(StringLookup.dc(-53325832) + codigo1.Replace("'", "''") + StringLookup.dc(-53326782) + codigo2.Replace("'", "''") + StringLookup.dc(-53326745), CONFIG.SystemConnectionString)
                    If dtDatos IsNot Nothing AndAlso dtDatos.Rows.Count > 0 Then
                        ' Only the first row is read; any further matching rows are ignored.
                        valorBD = dtDatos.Rows(0)(StringLookup.dc(-53324652)).ToString.Trim
                        If valorActual <> valorBD Then
                            System.Windows.Forms.MessageBox.Show(StringLookup.dc(-53326735) + codigo2 + StringLookup.dc(-53326209) + codigo1 + StringLookup.dc(-53326700) + valorBD, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                            Return False
                        End If
                    End If
                End If
            End If

            Return True
        Catch Ex As Exception
            ' No Return follows the message, so the function yields False.
            MsgBox(StringLookup.dc(-53326649) + Ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Fills the book from the civil-registry service by ID. Returns True whenever no exception
    ''' occurs, including when the service reports an error code.
    ''' </summary>
    Public Shared Function Clinica_RegistroCivil_ValidaCedula(ByVal Book As Object, ByVal Sender As Object) As Boolean
        Try
            If CallByName(Book, StringLookup.dc(-53283274), CallType.Get) IsNot Nothing Then 'if de condicion
                ' A missing entry makes ToString throw, which lands in the Catch and yields False.
                Dim Cedula As String = CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53282042), CallType.Get, StringLookup.dc(-53326612)).ToString.Trim
                Dim ws As New WSConsultaCiudadano.ConsultaCiudadanoClient
                ' If the service returns Nothing, the first field access below throws and is
                ' handled by the Catch.
                Dim datDatosCiud As WSConsultaCiudadano.ciudadano = ws.BusquedaPorNui(StringLookup.dc(-53326607), StringLookup.dc(-53333242), StringLookup.dc(-53333233), StringLookup.dc(-53333217), Cedula)
                CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53333204), datDatosCiud.Nombre)
                CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53333190), datDatosCiud.FechaNacimiento)
                ' Only an exact match with the looked-up value gives the first sex value; anything
                ' else, including empty, gives the second.
                CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53333162), IIf(datDatosCiud.Sexo = StringLookup.dc(-53333155), StringLookup.dc(-53333138), StringLookup.dc(-53282493)))
                ' Street, house number and address are joined with one separator, so an empty part
                ' leaves two separators side by side.
                CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53333130), datDatosCiud.Calle & StringLookup.dc(-53294196) & datDatosCiud.NumeroCasa & StringLookup.dc(-53294196) & datDatosCiud.Domicilio)
                CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53333113), datDatosCiud.Instruccion)
                CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53333099), datDatosCiud.LugarNacimiento)
                CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53333073), datDatosCiud.EstadoCivil)
                CallByName(CallByName(Book, StringLookup.dc(-53283274), CallType.Get), StringLookup.dc(-53290230), CallType.Method, StringLookup.dc(-53333059), datDatosCiud.Profesion)
                ' The error code is checked only after every field is written, so the book already
                ' holds the returned data when the message appears.
                If datDatosCiud.CodigoError <> StringLookup.dc(-53333043) Then
                    System.Windows.Forms.MessageBox.Show(StringLookup.dc(-53333037), String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If 'fin if de condicion
            Return True
        Catch ex As Exception
            MsgBox(StringLookup.dc(-53333479) + ex.Message)
        End Try

    End Function

End Class
