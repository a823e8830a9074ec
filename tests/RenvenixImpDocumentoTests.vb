Option Strict On
Option Explicit On

Public Class RenvenixImpDocumentoTests

    Private Const E As Char = ControlChars.Esc
    ''' <summary>
    ''' Each test instance gets its own fresh temporary folder, which serves as the printer.
    ''' </summary>
    Private ReadOnly cCarpeta As String = Directory.CreateTempSubdirectory().FullName
    Private ReadOnly oDocumento As New RenvenixImpDocumento

    Public Sub New()
        ' With the folder as printer and "Prueba" as document, the output lands in Prueba.prn
        ' there, which Impreso reads.
        oDocumento.Iniciar(cCarpeta, "Prueba")
    End Sub

    ' Ends the document and returns the bytes that reached the printer.
    Private Function Impreso() As String
        ' Finalizar runs first so all bytes are written; Latin1 maps each byte back to one
        ' character.
        oDocumento.Finalizar()
        Return File.ReadAllText(Path.Combine(cCarpeta, "Prueba.prn"), Text.Encoding.Latin1)
    End Function

    <Fact>
    Public Sub IniciarAbreLaImpresoraONoImprimeNada()
        Assert.True(oDocumento.ImpInicio)
        Assert.True(File.Exists(Path.Combine(cCarpeta, "Prueba.prn")))
        Assert.False(oDocumento.Iniciar(Path.Combine(cCarpeta, "NoExiste")))
        Assert.False(oDocumento.ImpInicio)
        ' After the failed Iniciar this call must not throw, unlike printing after Finalizar
        ' below.
        oDocumento.Imprimir("A", 1, 1, TIPO_LETRA.Normal)
        Assert.False(oDocumento.Iniciar(cCarpeta, "NoExiste/Prueba"))
    End Sub

    <Fact>
    Public Sub HojaAvanzaFilasColumnasYPaginas()
        ' From the start, row 2 column 3 gives the style bytes, two line feeds, a carriage return
        ' and two spaces.
        oDocumento.Imprimir("AÑ", 2, 3, TIPO_LETRA.Normal)
        ' "AÑ" ends at column 4, so column 8 is reached with three spaces after the new style.
        oDocumento.Imprimir("C", 2, 8, TIPO_LETRA.Expandida)
        ' Column 5 lies behind the current position, so "D" follows directly with no padding.
        oDocumento.Imprimir("D", 2, 5, TIPO_LETRA.Comprimida)
        oDocumento.FilaImprime = 3
        oDocumento.FilaImprime = 4
        oDocumento.Imprimir("E", 4, 2, TIPO_LETRA.Normal)
        Assert.Equal(4, oDocumento.FilaActual)
        ' Row 1 is above row 4, so a form feed starts a new page, then one line feed reaches row
        ' 1.
        oDocumento.Imprimir("F", 1, 1, TIPO_LETRA.Normal)

        Assert.Equal(E & "!" & ChrW(0) & vbLf & vbLf & vbCr & "  AÑ" & E & "!" & ChrW(32) & "   C" & _
                     E & "!" & ChrW(1) & "D" & E & "!" & ChrW(0) & vbLf & vbLf & vbCr & " E" & _
                     E & "!" & ChrW(0) & vbFormFeed & vbLf & vbCr & "F", Impreso())
    End Sub

    <Fact>
    Public Sub TicketDescuentaLaFilaAnunciadaSinImprimir()
        oDocumento.AnchoPagina = 40
        oDocumento.Imprimir("A", 3, 1, TIPO_LETRA.Normal)
        oDocumento.FilaImprime = 5
        oDocumento.FilaImprime = 7
        ' With width 40, going from row 3 to row 7 after announcing rows 5 and 7 takes three line
        ' feeds, not four, while page mode above still gave two for rows 2 to 4.
        oDocumento.Imprimir("B", 7, 1, TIPO_LETRA.Normal)

        Assert.Equal(E & "!" & ChrW(0) & vbLf & vbLf & vbLf & vbCr & "A" & _
                     E & "!" & ChrW(0) & vbLf & vbLf & vbLf & vbCr & "B", Impreso())
    End Sub

    <Fact>
    Public Sub ComandosEnvianSuSecuencia()
        For Each cComando As String In {"$RECEIP", "$JOURNA", "$RECJOU", "$PASLIP", "$CORPAP", "$IMPROT", _
                                        "$INIIMP", "$RETCAR", "$SALLIN", "$SALPAG", "$RECDUP", "$OTROCO", "$ABCDE"}
            oDocumento.Imprimir(cComando, 2, 1, TIPO_LETRA.Normal)
        Next

        ' The first four commands send Esc "c0" with the same station bits that PapelImprimir
        ' builds (2, 1, 3, 4); only "$ABCDE" gets a style and a row advance.
        Assert.Equal(E & "c0" & ChrW(2) & E & "c0" & ChrW(1) & E & "c0" & ChrW(3) & E & "c0" & ChrW(4) & _
                     E & "i" & E & "{1" & E & "@" & vbCrLf & vbLf & vbLf & vbCr & vbFormFeed & _
                     E & "!" & ChrW(0) & vbLf & vbLf & vbCr & "$ABCDE", Impreso())
    End Sub

    <Fact>
    Public Sub LargoPaginaEnviaRenglones()
        oDocumento.LargoPagina(66)
        Assert.Equal(E & "C" & ChrW(66), Impreso())
    End Sub

    <Fact>
    Public Sub ImprimirDespuesDeFinalizarFallaYCierraElInicio()
        oDocumento.Finalizar()
        ' After Finalizar the write fails with the same message that RenvenixImpresion.Imprimir
        ' raises, and ImpInicio turns False.
        Dim oError As Exception = Assert.Throws(Of Exception)(Sub() oDocumento.Imprimir("A", 1, 1, TIPO_LETRA.Normal))
        Assert.Equal("No se pudo escribir en la impresora", oError.Message)
        Assert.False(oDocumento.ImpInicio)
    End Sub

End Class
