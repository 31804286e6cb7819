' Holds the display side of the main form: it fills four category buttons from a table of
' categories, paints a fixed colour scheme on the form and its action buttons, quotes dates for
' use in SQL text, and returns a fixed report definition string. llenaClasificacion reads
' dtClasificacion and the offset held in var, so both must be set before it runs, and it must be
' run again whenever either changes for the buttons to match. Desing and reportDesign use no
' shared state and give the same result on every call. FechaSQL only builds a string and runs no
' query.
Imports System.Data.OleDb
Imports System
Imports SQLCloudV24


Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows up to four categories as a window over dtClasificacion, and hides any slot that has no
    ''' row behind it. The form must hold direct children named btnClasificacion1 to
    ''' btnClasificacion4, because Controls is looked up by name and a missing name leaves nothing
    ''' to set.
    ''' </summary>
    Public Sub llenaClasificacion()
        ' With an empty table no button is touched, so the buttons keep whatever visibility and
        ' text they had before.
        If dtClasificacion.Rows.Count = 0 Then
            Exit Sub
        End If
        ' rv is the table row index for the current slot, and V is the slot number, from 1 to 4.
        Dim rv As Integer = 0
        Dim V As Integer = 1

        ' Post-tested loop, so slot 1 is always handled, and the loop runs exactly four times.
        Do

            ' The offset var shifts which row each slot shows. For example, with var = 1 and three
            ' rows, slots 1, 2 and 3 get rows 0, 1 and 2, and slot 4 gets rv = 3, which is out of
            ' range, so it is hidden. With var = 2, slot 1 gets rv = -1 and is hidden too.
            rv = V - var
            ' Both bounds are checked, so a negative index from a large var or an index past the
            ' last row never reaches Rows(), which would throw.
            If rv < dtClasificacion.Rows.Count And rv >= 0 Then
                ' Colours belong to the slot, not to the row. When var changes, a category moves
                ' to another slot and takes on that slot's colour.
                Select Case V
                    Case 1
                        Controls("btnClasificacion" & V).BackColor = Color.FromArgb(255, 118, 117)
                    Case 2
                        Controls("btnClasificacion" & V).BackColor = Color.FromArgb(220, 118, 51)
                    Case 3
                        Controls("btnClasificacion" & V).BackColor = Color.FromArgb(93, 173, 226)
                    Case 4
                        Controls("btnClasificacion" & V).BackColor = Color.FromArgb(141, 110, 99)

                End Select
                ' The text is taken from the same rv index that passed the range check above,
                ' since V - var equals rv.
                If dtClasificacion.Rows.Count <> 0 Then
                    Controls("btnClasificacion" & V).Visible = True
                    ' CStr on a DBNull value in the clasificacion column would throw, so every row
                    ' shown needs a value there.
                    Controls("btnClasificacion" & V).Text = CStr(dtClasificacion.Rows(V - var).Item("clasificacion"))
                End If
            Else
                ' Out-of-range slots are hidden, not cleared, so their old text stays but is not
                ' seen.
                Controls("btnClasificacion" & V).Visible = False
            End If
            V = V + 1
        Loop While V <= 4

    End Sub

    ''' <summary>
    ''' Applies a fixed colour scheme on every call. It changes only BackColor and ForeColor, so it
    ''' can be called again at any time, and it is safe against any layout work.
    ''' </summary>
    Public Sub Desing()
        ' The form gets a pure white background, so the coloured buttons stand out against it.
        Me.BackColor = Color.FromArgb(255, 255, 255)

        ' Each action button gets its own fill colour; the two joining and splitting buttons share
        ' one dark fill.
        btnSalir.BackColor = Color.FromArgb(205, 97, 85)
        btnImpresora.BackColor = Color.FromArgb(109, 122, 138)
        btnBorrarComensal.BackColor = Color.FromArgb(204, 142, 53)
        btnAgregar.BackColor = Color.FromArgb(0, 177, 105)
        btnUnir.BackColor = Color.FromArgb(44, 58, 71)
        btnSepararMesa.BackColor = Color.FromArgb(44, 58, 71)

        ' The four lighter-filled buttons use black text.
        btnSalir.ForeColor = Color.FromArgb(0, 0, 0)
        btnImpresora.ForeColor = Color.FromArgb(0, 0, 0)
        btnBorrarComensal.ForeColor = Color.FromArgb(0, 0, 0)
        btnAgregar.ForeColor = Color.FromArgb(0, 0, 0)
        ' The two buttons with the dark fill (44, 58, 71) get near-white text (251, 251, 251) so
        ' their labels stay readable; black would hardly show on that fill.
        btnUnir.ForeColor = Color.FromArgb(251, 251, 251)
        btnSepararMesa.ForeColor = Color.FromArgb(251, 251, 251)

    End Sub


    ''' <summary>
    ''' Turns a date into a quoted literal to splice into SQL text. Only the date part is kept and
    ''' any time of day is dropped.
    ''' </summary>
    Private Function FechaSQL(ByVal dato As Date) As String
        ' Month and day are zero-padded to two digits and the year to four, so the result is
        ' always 10 characters including both single quotes. The yyyyMMdd form carries no
        ' separators, so it does not depend on any regional date order.
        FechaSQL = "'" & dato.ToString("yyyyMMdd") & "'"
    End Function
    ''' <summary>
    ''' Builds and returns one fixed string by joining literal pieces in order. Nothing from the
    ''' form, the tables or the arguments goes into it, so every call returns the same text.
    ''' </summary>
    Public Function reportDesign() As String
        ' Starts from an empty string so the first &= gives exactly the first piece.
        Dim r As String = ""
        ' The pieces have no separators between them, so the result is their exact joining.
        ' Adding, dropping or reordering a piece changes the returned text from that point on.
        r &= "PD94bWwgdmVyc2lvbj0iMS4wIiBlbmNvZGluZz0idXRmLTgiIHN0YW5kYWxvbmU9InllcyI/Pg0KPFN0aVNlcmlhbGl6ZXIgdmVy"
        r &= "c2lvbj0iMS4wMiIgdHlwZT0iTmV0IiBhcHBsaWNhdGlvbj0iU3RpUmVwb3J0Ij4NCiAgPERpY3Rpb25hcnkgUmVmPSIxIiB0eXBl"
        r &= "PSJEaWN0aW9uYXJ5IiBpc0tleT0idHJ1ZSI+DQogICAgPEJ1c2luZXNzT2JqZWN0cyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAv"
        r &= "Pg0KICAgIDxEYXRhYmFzZXMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIgLz4NCiAgICA8RGF0YVNvdXJjZXMgaXNMaXN0PSJ0cnVl"
        r &= "IiBjb3VudD0iMSI+DQogICAgICA8Q29tYW5kYXMgUmVmPSIyIiB0eXBlPSJEYXRhVGFibGVTb3VyY2UiIGlzS2V5PSJ0cnVlIj4N"
        r &= "CiAgICAgICAgPEFsaWFzPkNvbWFuZGFzPC9BbGlhcz4NCiAgICAgICAgPENvbHVtbnMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iOCI+"
        r &= "DQogICAgICAgICAgPHZhbHVlPmlkLFN5c3RlbS5JbnQzMjwvdmFsdWU+DQogICAgICAgICAgPHZhbHVlPm1lc2EsU3lzdGVtLlN0"
        r &= "cmluZzwvdmFsdWU+DQogICAgICAgICAgPHZhbHVlPmFydGljdWxvLFN5c3RlbS5TdHJpbmc8L3ZhbHVlPg0KICAgICAgICAgIDx2"
        r &= "YWx1ZT5jb21lbnNhbCxTeXN0ZW0uSW50MzI8L3ZhbHVlPg0KICAgICAgICAgIDx2YWx1ZT5wcmVjaW8sU3lzdGVtLkRlY2ltYWw8"
        r &= "L3ZhbHVlPg0KICAgICAgICAgIDx2YWx1ZT5jb25maXJtYWRvLFN5c3RlbS5JbnQzMjwvdmFsdWU+DQogICAgICAgICAgPHZhbHVl"
        r &= "PmVuY2FqYSxTeXN0ZW0uSW50MzI8L3ZhbHVlPg0KICAgICAgICAgIDx2YWx1ZT5lbGltaW5hZG8sU3lzdGVtLkludDE2PC92YWx1"
        r &= "ZT4NCiAgICAgICAgPC9Db2x1bW5zPg0KICAgICAgICA8RGljdGlvbmFyeSBpc1JlZj0iMSIgLz4NCiAgICAgICAgPE5hbWU+Q29t"
        r &= "YW5kYXM8L05hbWU+DQogICAgICAgIDxOYW1lSW5Tb3VyY2U+RGF0b3NNeUJ1c2luZXNzLkNvbWFuZGFzPC9OYW1lSW5Tb3VyY2U+"
        r &= "DQogICAgICA8L0NvbWFuZGFzPg0KICAgIDwvRGF0YVNvdXJjZXM+DQogICAgPFJlbGF0aW9ucyBpc0xpc3Q9InRydWUiIGNvdW50"
        r &= "PSIwIiAvPg0KICAgIDxSZXBvcnQgaXNSZWY9IjAiIC8+DQogICAgPFZhcmlhYmxlcyBpc0xpc3Q9InRydWUiIGNvdW50PSIxMCI+"
        r &= "DQogICAgICA8dmFsdWU+TXlWYXJpYWJsZXMsVXN1YXJpbyxVc3VhcmlvLFN5c3RlbS5TdHJpbmcsU1VQLEZhbHNlLEZhbHNlPC92"
        r &= "YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxQcm9waW5hLFByb3BpbmEsU3lzdGVtLlN0cmluZyxfeDAwMzBfLEZhbHNl"
        r &= "LEZhbHNlPC92YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxFbXByZXNhLEVtcHJlc2EsU3lzdGVtLlN0cmluZyxFTVBS"
        r &= "RVNBLEZhbHNlLEZhbHNlPC92YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxNZXNhLE1lc2EsU3lzdGVtLlN0cmluZyxf"
        r &= "eDAwMzBfLEZhbHNlLEZhbHNlPC92YWx1ZT4NCiAgICAgIDx2YWx1ZT5NeVZhcmlhYmxlcyxGZWNoYSxGZWNoYSxTeXN0ZW0uU3Ry"
        r &= "aW5nLF94MDAzMV8yX3gwMDJGXzAxX3gwMDJGXzIwMjMsRmFsc2UsRmFsc2U8L3ZhbHVlPg0KICAgICAgPHZhbHVlPk15VmFyaWFi"
        r &= "bGVzLE1lc2VybyxNZXNlcm8sU3lzdGVtLlN0cmluZyxKb3JnZSxGYWxzZSxGYWxzZTwvdmFsdWU+DQogICAgICA8dmFsdWU+TXlW"
        r &= "YXJpYWJsZXMscyxzLFN5c3RlbS5TdHJpbmcsQWRvYmFkYV94MDAyMF86X3gwMDIwX194MDAyNF8xMjAuMDBfeDAwMERfX3gwMDBB"
        r &= "X0FycmFjaGVyYV94MDAyMF86X3gwMDIwX194MDAyNF8yNTAuMDBfeDAwMERfX3gwMDBBX1F1ZXNvX3gwMDIwX2Z1bmRpZG9feDAw"
        r &= "MjBfOl94MDAyMF9feDAwMjRfNjAuMDBfeDAwMERfX3gwMDBBXyxGYWxzZSxGYWxzZTwvdmFsdWU+DQogICAgICA8dmFsdWU+TXlW"
        r &= "YXJpYWJsZXMsSW1wb3J0ZSxJbXBvcnRlLFN5c3RlbS5TdHJpbmcsX3gwMDI0XzQzMC4wMCxGYWxzZSxGYWxzZTwvdmFsdWU+DQog"
        r &= "ICAgICA8dmFsdWU+TXlWYXJpYWJsZXMsRGVzY3VlbnRvLERlc2N1ZW50byxTeXN0ZW0uU3RyaW5nLF94MDAyNF84Ni4wMCxGYWxz"
        r &= "ZSxGYWxzZTwvdmFsdWU+DQogICAgICA8dmFsdWU+TXlWYXJpYWJsZXMsVG90YWwsVG90YWwsU3lzdGVtLlN0cmluZyxfeDAwMjRf"
        r &= "MzQ0LjAwLEZhbHNlLEZhbHNlPC92YWx1ZT4NCiAgICA8L1ZhcmlhYmxlcz4NCiAgPC9EaWN0aW9uYXJ5Pg0KICA8RW5naW5lVmVy"
        r &= "c2lvbj5FbmdpbmVWMjwvRW5naW5lVmVyc2lvbj4NCiAgPEdsb2JhbGl6YXRpb25TdHJpbmdzIGlzTGlzdD0idHJ1ZSIgY291bnQ9"
        r &= "IjAiIC8+DQogIDxNZXRhVGFncyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAvPg0KICA8UGFnZXMgaXNMaXN0PSJ0cnVlIiBjb3Vu"
        ' A piece may end partway through a unit that the next piece finishes, so any edit must be
        ' made on the joined text and then split again, not made on one piece alone.
        r &= "dD0iMSI+DQogICAgPFBhZ2UxIFJlZj0iMyIgdHlwZT0iUGFnZSIgaXNLZXk9InRydWUiPg0KICAgICAgPEJvcmRlcj5Ob25lO0Js"
        r &= "YWNrOzI7U29saWQ7RmFsc2U7NDtCbGFjazwvQm9yZGVyPg0KICAgICAgPEJydXNoPlRyYW5zcGFyZW50PC9CcnVzaD4NCiAgICAg"
        r &= "IDxDb21wb25lbnRzIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjEiPg0KICAgICAgICA8UGFnZUhlYWRlckJhbmQzIFJlZj0iNCIgdHlw"
        r &= "ZT0iUGFnZUhlYWRlckJhbmQiIGlzS2V5PSJ0cnVlIj4NCiAgICAgICAgICA8QnJ1c2g+VHJhbnNwYXJlbnQ8L0JydXNoPg0KICAg"
        r &= "ICAgICAgIDxDbGllbnRSZWN0YW5nbGU+MCwwLjQsNy42LDIuODwvQ2xpZW50UmVjdGFuZ2xlPg0KICAgICAgICAgIDxDb21wb25l"
        r &= "bnRzIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjMiPg0KICAgICAgICAgICAgPFRleHQ1MCBSZWY9IjUiIHR5cGU9IlRleHQiIGlzS2V5"
        r &= "PSJ0cnVlIj4NCiAgICAgICAgICAgICAgPEJvcmRlcj5Ub3A7QmxhY2s7MTtTb2xpZDtGYWxzZTs0O0JsYWNrPC9Cb3JkZXI+DQog"
        r &= "ICAgICAgICAgICAgIDxCcnVzaD5UcmFuc3BhcmVudDwvQnJ1c2g+DQogICAgICAgICAgICAgIDxDbGllbnRSZWN0YW5nbGU+MCww"
        r &= "LDcuNiwwLjg8L0NsaWVudFJlY3RhbmdsZT4NCiAgICAgICAgICAgICAgPENvbmRpdGlvbnMgaXNMaXN0PSJ0cnVlIiBjb3VudD0i"
        r &= "MCIgLz4NCiAgICAgICAgICAgICAgPEZvbnQ+QXJpYWwsMjAsQm9sZDwvRm9udD4NCiAgICAgICAgICAgICAgPEd1aWQ+OTVhNzQ1"
        r &= "ZmNlOTRmNGYyZGIyZjhjMzVhNDI0NDlhYTY8L0d1aWQ+DQogICAgICAgICAgICAgIDxIb3JBbGlnbm1lbnQ+Q2VudGVyPC9Ib3JB"
        r &= "bGlnbm1lbnQ+DQogICAgICAgICAgICAgIDxNYXJnaW5zPjAsMCwwLDA8L01hcmdpbnM+DQogICAgICAgICAgICAgIDxOYW1lPlRl"
        r &= "eHQ1MDwvTmFtZT4NCiAgICAgICAgICAgICAgPFBhZ2UgaXNSZWY9IjMiIC8+DQogICAgICAgICAgICAgIDxQYXJlbnQgaXNSZWY9"
        r &= "IjQiIC8+DQogICAgICAgICAgICAgIDxUZXh0PntFbXByZXNhfTwvVGV4dD4NCiAgICAgICAgICAgICAgPFRleHRCcnVzaD5CbGFj"
        r &= "azwvVGV4dEJydXNoPg0KICAgICAgICAgICAgPC9UZXh0NTA+DQogICAgICAgICAgICA8VGV4dDUxIFJlZj0iNiIgdHlwZT0iVGV4"
        r &= "dCIgaXNLZXk9InRydWUiPg0KICAgICAgICAgICAgICA8QnJ1c2g+VHJhbnNwYXJlbnQ8L0JydXNoPg0KICAgICAgICAgICAgICA8"
        r &= "Q2xpZW50UmVjdGFuZ2xlPjAsMC44LDcuNiwwLjY8L0NsaWVudFJlY3RhbmdsZT4NCiAgICAgICAgICAgICAgPENvbmRpdGlvbnMg"
        r &= "aXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIgLz4NCiAgICAgICAgICAgICAgPEZvbnQ+QXJpYWwsOCxCb2xkPC9Gb250Pg0KICAgICAg"
        r &= "ICAgICAgICA8R3VpZD43M2IzZmE4Y2FjMTc0OTIxYjE2ZjBhYjg2MjgzYjRkNTwvR3VpZD4NCiAgICAgICAgICAgICAgPE1hcmdp"
        r &= "bnM+MCwwLDAsMDwvTWFyZ2lucz4NCiAgICAgICAgICAgICAgPE5hbWU+VGV4dDUxPC9OYW1lPg0KICAgICAgICAgICAgICA8UGFn"
        r &= "ZSBpc1JlZj0iMyIgLz4NCiAgICAgICAgICAgICAgPFBhcmVudCBpc1JlZj0iNCIgLz4NCiAgICAgICAgICAgICAgPFRleHQ+LS0t"
        r &= "LS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0tLS0t"
        r &= "LS0tLTwvVGV4dD4NCiAgICAgICAgICAgICAgPFRleHRCcnVzaD5CbGFjazwvVGV4dEJydXNoPg0KICAgICAgICAgICAgICA8VHlw"
        r &= "ZT5FeHByZXNzaW9uPC9UeXBlPg0KICAgICAgICAgICAgICA8VmVydEFsaWdubWVudD5DZW50ZXI8L1ZlcnRBbGlnbm1lbnQ+DQog"
        r &= "ICAgICAgICAgICA8L1RleHQ1MT4NCiAgICAgICAgICAgIDxQYW5lbDEgUmVmPSI3IiB0eXBlPSJQYW5lbCIgaXNLZXk9InRydWUi"
        r &= "Pg0KICAgICAgICAgICAgICA8QnJ1c2g+VHJhbnNwYXJlbnQ8L0JydXNoPg0KICAgICAgICAgICAgICA8Q2FuQnJlYWs+VHJ1ZTwv"
        r &= "Q2FuQnJlYWs+DQogICAgICAgICAgICAgIDxDYW5Hcm93PlRydWU8L0Nhbkdyb3c+DQogICAgICAgICAgICAgIDxDYW5TaHJpbms+"
        r &= "VHJ1ZTwvQ2FuU2hyaW5rPg0KICAgICAgICAgICAgICA8Q2xpZW50UmVjdGFuZ2xlPjAsMS4yLDcuNiwxMzwvQ2xpZW50UmVjdGFu"
        r &= "Z2xlPg0KICAgICAgICAgICAgICA8Q29tcG9uZW50cyBpc0xpc3Q9InRydWUiIGNvdW50PSIxIj4NCiAgICAgICAgICAgICAgICA8"
        r &= "VGV4dDggUmVmPSI4IiB0eXBlPSJUZXh0IiBpc0tleT0idHJ1ZSI+DQogICAgICAgICAgICAgICAgICA8QXV0b1dpZHRoPlRydWU8"
        r &= "L0F1dG9XaWR0aD4NCiAgICAgICAgICAgICAgICAgIDxCcnVzaD5UcmFuc3BhcmVudDwvQnJ1c2g+DQogICAgICAgICAgICAgICAg"
        r &= "ICA8Q2FuQnJlYWs+VHJ1ZTwvQ2FuQnJlYWs+DQogICAgICAgICAgICAgICAgICA8Q2FuR3Jvdz5UcnVlPC9DYW5Hcm93Pg0KICAg"
        r &= "ICAgICAgICAgICAgICAgPENhblNocmluaz5UcnVlPC9DYW5TaHJpbms+DQogICAgICAgICAgICAgICAgICA8Q2xpZW50UmVjdGFu"
        r &= "Z2xlPjAsMC4yLDcuNiwxMi44PC9DbGllbnRSZWN0YW5nbGU+DQogICAgICAgICAgICAgICAgICA8Q29uZGl0aW9ucyBpc0xpc3Q9"
        r &= "InRydWUiIGNvdW50PSIwIiAvPg0KICAgICAgICAgICAgICAgICAgPEZvbnQ+QXJpYWwsOCxCb2xkPC9Gb250Pg0KICAgICAgICAg"
        r &= "ICAgICAgICAgPEd1aWQ+NWQ4NDAyYmY2MTdlNDVkZDk0MDZlYmYyNDNiNjg2YTU8L0d1aWQ+DQogICAgICAgICAgICAgICAgICA8"
        r &= "TWFyZ2lucz4wLDAsMCwwPC9NYXJnaW5zPg0KICAgICAgICAgICAgICAgICAgPE5hbWU+VGV4dDg8L05hbWU+DQogICAgICAgICAg"
        r &= "ICAgICAgICA8UGFnZSBpc1JlZj0iMyIgLz4NCiAgICAgICAgICAgICAgICAgIDxQYXJlbnQgaXNSZWY9IjciIC8+DQogICAgICAg"
        r &= "ICAgICAgICAgICA8VGV4dD57c308L1RleHQ+DQogICAgICAgICAgICAgICAgICA8VGV4dEJydXNoPkJsYWNrPC9UZXh0QnJ1c2g+"
        r &= "DQogICAgICAgICAgICAgICAgICA8VHlwZT5FeHByZXNzaW9uPC9UeXBlPg0KICAgICAgICAgICAgICAgIDwvVGV4dDg+DQogICAg"
        ' Each &= makes a new string from the growing result, so building the full value copies
        ' earlier text many times over. This work is repeated on every call because nothing is
        ' cached.
        r &= "ICAgICAgICAgIDwvQ29tcG9uZW50cz4NCiAgICAgICAgICAgICAgPENvbmRpdGlvbnMgaXNMaXN0PSJ0cnVlIiBjb3VudD0iMCIg"
        r &= "Lz4NCiAgICAgICAgICAgICAgPE5hbWU+UGFuZWwxPC9OYW1lPg0KICAgICAgICAgICAgICA8UGFnZSBpc1JlZj0iMyIgLz4NCiAg"
        r &= "ICAgICAgICAgICAgPFBhcmVudCBpc1JlZj0iNCIgLz4NCiAgICAgICAgICAgIDwvUGFuZWwxPg0KICAgICAgICAgIDwvQ29tcG9u"
        r &= "ZW50cz4NCiAgICAgICAgICA8Q29uZGl0aW9ucyBpc0xpc3Q9InRydWUiIGNvdW50PSIwIiAvPg0KICAgICAgICAgIDxHdWlkPmZm"
        r &= "NDJiZDQ4YjgxMDQ2YjA4ZDljNjRkNzZkZTIxYWM2PC9HdWlkPg0KICAgICAgICAgIDxOYW1lPlBhZ2VIZWFkZXJCYW5kMzwvTmFt"
        r &= "ZT4NCiAgICAgICAgICA8UGFnZSBpc1JlZj0iMyIgLz4NCiAgICAgICAgICA8UGFyZW50IGlzUmVmPSIzIiAvPg0KICAgICAgICA8"
        r &= "L1BhZ2VIZWFkZXJCYW5kMz4NCiAgICAgIDwvQ29tcG9uZW50cz4NCiAgICAgIDxDb25kaXRpb25zIGlzTGlzdD0idHJ1ZSIgY291"
        r &= "bnQ9IjAiIC8+DQogICAgICA8R3VpZD41NTg0NjVmNmE1NGU0YzljYmNkNjUyMzk4NGE1NzI1ZjwvR3VpZD4NCiAgICAgIDxNYXJn"
        r &= "aW5zPjAuMiwwLjIsMC4yLDAuMjwvTWFyZ2lucz4NCiAgICAgIDxOYW1lPlBhZ2UxPC9OYW1lPg0KICAgICAgPFBhZ2VIZWlnaHQ+"
        r &= "MTU8L1BhZ2VIZWlnaHQ+DQogICAgICA8UGFnZVdpZHRoPjg8L1BhZ2VXaWR0aD4NCiAgICAgIDxSZXBvcnQgaXNSZWY9IjAiIC8+"
        r &= "DQogICAgICA8V2F0ZXJtYXJrIFJlZj0iOSIgdHlwZT0iU3RpbXVsc29mdC5SZXBvcnQuQ29tcG9uZW50cy5TdGlXYXRlcm1hcmsi"
        r &= "IGlzS2V5PSJ0cnVlIj4NCiAgICAgICAgPEZvbnQ+QXJpYWwsMTAwPC9Gb250Pg0KICAgICAgICA8VGV4dEJydXNoPls1MDowOjA6"
        r &= "MF08L1RleHRCcnVzaD4NCiAgICAgIDwvV2F0ZXJtYXJrPg0KICAgIDwvUGFnZTE+DQogIDwvUGFnZXM+DQogIDxQcmludGVyU2V0"
        r &= "dGluZ3MgUmVmPSIxMCIgdHlwZT0iU3RpbXVsc29mdC5SZXBvcnQuUHJpbnQuU3RpUHJpbnRlclNldHRpbmdzIiBpc0tleT0idHJ1"
        r &= "ZSIgLz4NCiAgPFJlZmVyZW5jZWRBc3NlbWJsaWVzIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjgiPg0KICAgIDx2YWx1ZT5TeXN0ZW0u"
        r &= "RGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3lzdGVtLkRyYXdpbmcuRGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3lzdGVtLldpbmRv"
        r &= "d3MuRm9ybXMuRGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3lzdGVtLkRhdGEuRGxsPC92YWx1ZT4NCiAgICA8dmFsdWU+U3lzdGVt"
        r &= "LlhtbC5EbGw8L3ZhbHVlPg0KICAgIDx2YWx1ZT5TdGltdWxzb2Z0LkNvbnRyb2xzLkRsbDwvdmFsdWU+DQogICAgPHZhbHVlPlN0"
        r &= "aW11bHNvZnQuQmFzZS5EbGw8L3ZhbHVlPg0KICAgIDx2YWx1ZT5TdGltdWxzb2Z0LlJlcG9ydC5EbGw8L3ZhbHVlPg0KICA8L1Jl"
        r &= "ZmVyZW5jZWRBc3NlbWJsaWVzPg0KICA8UmVwb3J0QWxpYXM+UmVwb3J0PC9SZXBvcnRBbGlhcz4NCiAgPFJlcG9ydENhY2hlTW9k"
        r &= "ZT5PbjwvUmVwb3J0Q2FjaGVNb2RlPg0KICA8UmVwb3J0Q2hhbmdlZD4xLzEzLzIwMjMgMToyNTowOSBQTTwvUmVwb3J0Q2hhbmdl"
        r &= "ZD4NCiAgPFJlcG9ydENyZWF0ZWQ+Ni8xNi8yMDExIDEyOjMxOjI0IEFNPC9SZXBvcnRDcmVhdGVkPg0KICA8UmVwb3J0RmlsZT5D"
        r &= "OlxVc2Vyc1xkZXNhclxEb3dubG9hZHNcQ29tYW5kYS5tcnQ8L1JlcG9ydEZpbGU+DQogIDxSZXBvcnRHdWlkPmFjNzIyODIxMzUw"
        r &= "MjRlMzk5MzAwMWZkNzc2N2NmMmU4PC9SZXBvcnRHdWlkPg0KICA8UmVwb3J0TmFtZT5SZXBvcnQ8L1JlcG9ydE5hbWU+DQogIDxS"
        r &= "ZXBvcnRVbml0PkNlbnRpbWV0ZXJzPC9SZXBvcnRVbml0Pg0KICA8UmVwb3J0VmVyc2lvbj4yMDE1LjEuMDwvUmVwb3J0VmVyc2lv"
        r &= "bj4NCiAgPFNjcmlwdD5JbXBvcnRzIFN5c3RlbQ0KSW1wb3J0cyBTeXN0ZW0uRHJhd2luZw0KSW1wb3J0cyBTeXN0ZW0uV2luZG93"
        r &= "cy5Gb3Jtcw0KSW1wb3J0cyBTeXN0ZW0uRGF0YQ0KSW1wb3J0cyBTdGltdWxzb2Z0LkNvbnRyb2xzDQpJbXBvcnRzIFN0aW11bHNv"
        r &= "ZnQuQmFzZS5EcmF3aW5nDQpJbXBvcnRzIFN0aW11bHNvZnQuUmVwb3J0DQpJbXBvcnRzIFN0aW11bHNvZnQuUmVwb3J0LkRpYWxv"
        r &= "Z3MNCkltcG9ydHMgU3RpbXVsc29mdC5SZXBvcnQuQ29tcG9uZW50cw0KDQpOYW1lc3BhY2UgUmVwb3J0cw0KICAgIFB1YmxpYyBD"
        r &= "bGFzcyBSZXBvcnQNCiAgICAgICAgSW5oZXJpdHMgU3RpbXVsc29mdC5SZXBvcnQuU3RpUmVwb3J0DQoNCiAgICAgICAgUHVibGlj"
        r &= "IFN1YiBOZXcoKQ0KICAgICAgICAgICAgTXlCYXNlLk5ldw0KICAgICAgICAgICAgTWUuSW5pdGlhbGl6ZUNvbXBvbmVudA0KICAg"
        r &= "ICAgICBFbmQgU3ViDQoNCiAgICAgICAgI1JlZ2lvbiAiU3RpUmVwb3J0IERlc2lnbmVyIGdlbmVyYXRlZCBjb2RlIC0gZG8gbm90"
        r &= "IG1vZGlmeSINCgkJI0VuZCBSZWdpb24gJ1N0aVJlcG9ydCBEZXNpZ25lciBnZW5lcmF0ZWQgY29kZSAtIGRvIG5vdCBtb2RpZnkN"
        r &= "CiAgICBFbmQgQ2xhc3MNCkVuZCBOYW1lc3BhY2UNCjwvU2NyaXB0Pg0KICA8U2NyaXB0TGFuZ3VhZ2U+VkI8L1NjcmlwdExhbmd1"
        ' The final piece is shorter than the others and ends the content. No trailing newline or
        ' padding is added after it.
        r &= "YWdlPg0KICA8U3R5bGVzIGlzTGlzdD0idHJ1ZSIgY291bnQ9IjAiIC8+DQo8L1N0aVNlcmlhbGl6ZXI+"
        ' The caller gets the joined text as it is. Any parsing or decoding is left to the code
        ' that uses it.
        Return r
    End Function

End Class
