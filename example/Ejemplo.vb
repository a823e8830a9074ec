Option Strict On
Option Explicit On

' Prints a short ticket on the printer named by the first argument.
Module Ejemplo

    Function Main(ByVal Argumentos() As String) As Integer
        Dim oTicket As New RenvenixImpDocumento

        ' With no argument an empty printer name is passed; a failed open returns exit code 1
        ' before anything is printed.
        If Not oTicket.Iniciar(If(Argumentos.Length > 0, Argumentos(0), ""), "Ejemplo") Then
            Console.WriteLine("No se pudo abrir la impresora")
            Return 1
        End If
        oTicket.AnchoPagina = 40
        oTicket.Imprimir("RENTENIX", 1, 13, TIPO_LETRA.Expandida)
        oTicket.Imprimir("Renta 2 dias", 3, 1, TIPO_LETRA.Normal)
        ' A five-character amount at column 36 ends at column 40, the width set above.
        oTicket.Imprimir("45.00", 3, 36, TIPO_LETRA.Normal)
        oTicket.Imprimir("Recargo", 4, 1, TIPO_LETRA.Normal)
        oTicket.Imprimir("10.00", 4, 36, TIPO_LETRA.Normal)
        oTicket.Imprimir("TOTAL", 6, 1, TIPO_LETRA.Expandida)
        oTicket.Imprimir("55.00", 6, 36, TIPO_LETRA.Normal)
        ' "$CORPAP" is sent as a printer command, which the tests expect as Esc "i", not as text.
        oTicket.Imprimir("$CORPAP", 6, 1, TIPO_LETRA.Normal)
        oTicket.Finalizar()
        Return 0
    End Function

End Module
