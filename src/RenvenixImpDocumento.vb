' Turns text placed at row and column positions into a sequential character stream for the base
' printer class. Imprimir first lets EsComando intercept seven-character "$" commands. It then
' uses ImpFila to emit a form feed, line feeds and a carriage return to reach the row, and ImpCol
' to pad spaces to reach the column. nFilaAnt and nColAnt carry the cursor between calls, so
' Iniciar must run first to reset them and set bInicio. On Ticket layouts, FilaImprime builds a
' count in nFilaDesc that ImpFila subtracts from its line feeds.
Option Strict On
Option Explicit On

Public Class RenvenixImpDocumento
    Inherits RenvenixImpresion

    Enum TIPO_IMPDOCUMENTO
        Ticket = 1
        Hoja = 2
    End Enum
    Private bInicio As Boolean
    Private nFilaImp As Integer
    Private nFilaDesc As Integer
    Private nColAnt As Integer
    Private nFilaAnt As Integer
    Private nLinea As Short
    Private nPage As Short
    Private nLineaPagina As Short
    Private nAnchoPagina As Short
    Private bSaltoPage As Boolean
    ''' <summary>
    ''' Only AnchoPagina changes this; Iniciar clears the width but leaves this value as last set.
    ''' </summary>
    Private nImpDocTipo As TIPO_IMPDOCUMENTO = TIPO_IMPDOCUMENTO.Hoja

    ReadOnly Property ImpInicio() As Boolean

        Get
            ImpInicio = bInicio

        End Get
    End Property

    Public Shadows Sub LargoPagina(ByVal Renglones As Short)
        nLineaPagina = Renglones
        MyBase.LargoPagina(Renglones)
    End Sub

    Public WriteOnly Property AnchoPagina() As Short
        Set(ByVal Value As Short)

            nAnchoPagina = Value

            ' A width of exactly 40 selects Ticket; any other value, including 0, selects Hoja.
            nImpDocTipo = CType(IIf(nAnchoPagina = 40, _
                            TIPO_IMPDOCUMENTO.Ticket, _
                            TIPO_IMPDOCUMENTO.Hoja), TIPO_IMPDOCUMENTO)

        End Set
    End Property

    ReadOnly Property FilaActual() As Integer
        Get

            FilaActual = nFilaAnt

        End Get
    End Property

    Public WriteOnly Property FilaImprime() As Integer
        Set(ByVal Fila As Integer)

            ' On Hoja layouts the call is ignored, so nFilaDesc stays 0 and ImpFila emits the full
            ' row difference.
            If nImpDocTipo = TIPO_IMPDOCUMENTO.Hoja Then
                Exit Property
            End If

            ' -1 means no row has been announced since the last ImpFila or Iniciar; announcing the
            ' same row again changes nothing.
            If nFilaImp = -1 Then
                nFilaDesc = 0
                nFilaImp = Fila
            ElseIf nFilaImp <> Fila Then
                ' A row change counts only while the announced row differs from the last printed
                ' row.
                If nFilaImp <> nFilaAnt Then
                    nFilaDesc += 1
                End If
                nFilaImp = Fila
            End If
        End Set
    End Property

    Public Shadows Function Iniciar(ByVal NombreImpresora As String, _
                                    Optional ByVal NombreDocumento As String = "") _
                                     As Boolean

        nFilaImp = -1
        nFilaDesc = 0

        nPage = 1
        nLinea = 1
        nColAnt = 0
        nFilaAnt = 0
        nLineaPagina = 0
        nAnchoPagina = 0

        bInicio = MyBase.Iniciar(NombreImpresora, NombreDocumento)
        Iniciar = bInicio

    End Function

    Public Overloads Sub Imprimir(ByVal Cadena As String, _
                                ByVal Fila As Integer, _
                                ByVal Col As Integer, _
                                ByVal LetTam As TIPO_LETRA)
        Try

            If Not bInicio Then
                Exit Sub
            End If

            ' Command strings are consumed here and never printed as text.
            If EsComando(Cadena, Fila) Then
                Exit Sub
            End If

            LetraTipo(LetTam)

            ' ImpFila must run before ImpCol because a row change resets nColAnt to 0, so the
            ' column padding then counts from the start of the line.
            Dim cCadenaInt As String = ImpFila(Fila)
            cCadenaInt &= ImpCol(Col, Cadena)
            Cadena = cCadenaInt & Cadena

            Call Imprimir(Cadena, False)

        Catch ex As Exception
            ' Any failure clears bInicio, so later calls return without printing until Iniciar
            ' succeeds again.
            bInicio = False
            Throw New Exception(ex.GetBaseException.Message)
        End Try

    End Sub

    Private Function ImpCol(ByVal Col As Integer, _
                            ByVal Cadena As String) As String

        ' For example, nColAnt 0, Col 5 and "ABC" give 4 spaces and leave nColAnt at 7; when Col
        ' is not past nColAnt, no padding is added.
        If nColAnt < Col Then
            ImpCol &= Space(Col - nColAnt - 1)
        End If
        nColAnt = Col + Len(Cadena) - 1

    End Function

    Private Function ImpFila(ByVal Fila As Integer) As String

        Dim ImpLf As Short

        ImpFila = ""

        ' Moving to an earlier row starts a new page and measures the row from 0.
        If nFilaAnt > Fila Then
            ImpFila = vbFormFeed
            nFilaAnt = 0
            nColAnt = 0
        End If

        If nFilaAnt < Fila Then
            ' For example, nFilaAnt 3, Fila 5 and nFilaDesc 1 give one line feed and a carriage
            ' return; if ImpLf is 0 or less, nothing is added.
            ImpLf = CShort(Fila - (nFilaAnt + nFilaDesc))

            If ImpLf > 0 Then
                ImpFila = ImpFila.PadRight(ImpFila.Length + ImpLf, _
                          ControlChars.Lf)

                ImpFila &= ControlChars.Cr
            End If

            nColAnt = 0
        End If
        ' Each row move consumes the pending-row bookkeeping from FilaImprime.
        nFilaImp = -1
        nFilaDesc = 0

        nFilaAnt = Fila

    End Function

    Private Function EsComando(ByVal cCampo As String, ByVal Fila As Integer) _
            As Boolean
        If (Len(cCampo) <> 7) Or (Left(cCampo, 1) <> "$") Then
            EsComando = False
            Exit Function
        End If

        EsComando = True
        Select Case Mid(cCampo, 1, 1)
            Case "$"
                ' A "$" string of this length that matches no case still returns True, so it is
                ' swallowed without output.
                Select Case cCampo

                    Case "$RECEIP"
                        PapelImprimir(False, True, False)

                    Case "$JOURNA"
                        PapelImprimir(True, False, False)

                    Case "$RECJOU"
                        PapelImprimir(True, True, False)

                    Case "$PASLIP"
                        PapelImprimir(False, False, True)

                    Case "$RECDUP", "$RECCAN"
                        Exit Select

                    Case "$IMPROT"
                        Imprimir(ControlChars.Esc + "{1", False)

                    Case "$CORPAP"
                        Imprimir(ControlChars.Esc + "i", False)

                    Case "$SALPAG"
                        SaltoPagina()
                        ' Restarts row counting so the next row is reached with line feeds from
                        ' the top.
                        nFilaAnt = 0


                    Case "$SALLIN"
                        ' Moves to Fila without printing any text.
                        Imprimir(ImpFila(Fila), False)

                    Case "$INIIMP"

                        Imprimir(ControlChars.Esc + "@", False)

                    Case "$PAUDOC", "$PAUFIN"
                        Exit Select

                    Case "$RETCAR"
                        Imprimir(vbCrLf, False)

                End Select
            Case Else
                EsComando = False
        End Select

    End Function

    Private Shadows Sub SaltoPagina()

        MyBase.SaltoPagina()
        ' The page and line counters advance only when bSaltoPage is set.
        If bSaltoPage Then
            nPage += 1S
            nLinea = 1S
        End If

    End Sub

End Class
