Option Strict On
Option Explicit On

' Raw link to a printer through the Windows print spooler.
Public Class RenvenixImpresion

    ''' <summary>
    ''' LetraTipo sends each value as the one byte after Esc "!", so Expandida reaches the printer
    ''' as byte 32.
    ''' </summary>
    Enum TIPO_LETRA
        Normal = 0
        Comprimida = 1
        Expandida = 32
    End Enum

    ''' <summary>
    ''' The sequential ANSI layout matches the level-1 document info that StartDocPrinterA reads;
    ''' pOutputFile is never set, so it goes as a null pointer.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> _
    Private Structure DOC_INFO_1
        Public pDocName As String
        Public pOutputFile As String
        Public pDatatype As String
    End Structure

    Private Declare Ansi Function OpenPrinterA Lib "winspool.drv" _
        (<MarshalAs(UnmanagedType.LPStr)> ByVal pPrinterName As String, _
         ByRef phPrinter As IntPtr, ByVal pDefault As IntPtr) As Boolean
    Private Declare Ansi Function StartDocPrinterA Lib "winspool.drv" _
        (ByVal hPrinter As IntPtr, ByVal Level As Integer, ByRef pDocInfo As DOC_INFO_1) As Integer
    Private Declare Function WritePrinter Lib "winspool.drv" _
        (ByVal hPrinter As IntPtr, ByVal pBuf As Byte(), ByVal cbBuf As Integer, _
         ByRef pcWritten As Integer) As Boolean
    Private Declare Function EndDocPrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean
    Private Declare Function ClosePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean

    ''' <summary>
    ''' Printer handle shared by every call; IntPtr.Zero means none is open, which Finalizar checks.
    ''' </summary>
    Private nImpresora As IntPtr

    ''' <summary>
    ''' Opens the printer and starts a RAW job so the bytes pass to the device unchanged; on either
    ''' failure it returns False with the handle reset to zero.
    ''' </summary>
    Public Function Iniciar(ByVal NombreImpresora As String, _
                            Optional ByVal NombreDocumento As String = "") As Boolean
        Dim tDocumento As New DOC_INFO_1

        Iniciar = False
        If Not OpenPrinterA(NombreImpresora, nImpresora, IntPtr.Zero) Then
            nImpresora = IntPtr.Zero
            Exit Function
        End If

        tDocumento.pDocName = NombreDocumento
        tDocumento.pDatatype = "RAW"
        ' A zero job id means failure; the handle opened above is closed here so it is not left
        ' open.
        If StartDocPrinterA(nImpresora, 1, tDocumento) = 0 Then
            ClosePrinter(nImpresora)
            nImpresora = IntPtr.Zero
            Exit Function
        End If
        Iniciar = True

    End Function

    Public Sub Imprimir(ByVal Cadena As String, ByVal SaltoLinea As Boolean)
        Dim nEscritos As Integer

        If SaltoLinea Then
            Cadena &= vbCrLf
        End If
        ' Latin1 turns each character up to 255 into one byte, so "Ñ" and the ChrW values built
        ' below each go out as a single byte.
        Dim Datos() As Byte = Text.Encoding.Latin1.GetBytes(Cadena)
        If Not WritePrinter(nImpresora, Datos, Datos.Length, nEscritos) Then
            Throw New Exception("No se pudo escribir en la impresora")
        End If

    End Sub

    ''' <summary>
    ''' Sends Esc "C" and the row count as one byte, so 66 goes as byte 66; counts above 255 do not
    ''' fit in that byte.
    ''' </summary>
    Public Sub LargoPagina(ByVal Renglones As Short)
        Imprimir(ControlChars.Esc & "C" & ChrW(Renglones), False)
    End Sub

    Public Sub LetraTipo(ByVal Tipo As TIPO_LETRA)
        Imprimir(ControlChars.Esc & "!" & ChrW(Tipo), False)
    End Sub

    Public Sub PapelImprimir(ByVal Diario As Boolean, ByVal Recibo As Boolean, ByVal Hoja As Boolean)
        Dim nEstacion As Integer

        ' Stations add as bits (Diario 1, Recibo 2, Hoja 4), so Diario with Recibo sends 3.
        If Diario Then nEstacion += 1
        If Recibo Then nEstacion += 2
        If Hoja Then nEstacion += 4
        Imprimir(ControlChars.Esc & "c0" & ChrW(nEstacion), False)

    End Sub

    Public Sub SaltoPagina()
        Imprimir(vbFormFeed, False)
    End Sub

    Public Sub Finalizar()
        If nImpresora = IntPtr.Zero Then
            Exit Sub
        End If
        ' The job is ended before the handle is closed; a second call returns at once because the
        ' handle is then zero.
        EndDocPrinter(nImpresora)
        ClosePrinter(nImpresora)
        nImpresora = IntPtr.Zero
    End Sub

End Class
