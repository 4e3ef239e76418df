' Builds, for each till session of a given day, a semicolon-separated sales file and can send it
' by FTP. Generate reads the day's sessions from the database and skips any whose store id has no
' entry in def.CaisseList. For each remaining session it writes a header record, then for each
' ticket one ET record, one LT record per article line and one LM settlement record. The file goes
' into GenerationDirectory under a name not yet used there, and when the FTPTransfer setting is
' on, Transfer uploads it. Both methods append progress and errors to the same ByRef result text.
Imports EnterpriseDT.Net.Ftp
Imports System.IO
Imports Solsys.slTools

Friend Class CaisseExport
	
	''' <summary>
	''' Rebuilt from the settings on every Generate call and used only for that call's data context.
	''' </summary>
	Private Shared _cxString as String
    ' Repertoire ou seront créés les fichiers pour le transfert sur le site ftp
    Friend Shared ReadOnly GenerationDirectory as String = "Data" & Path.DirectorySeparatorChar

    ''' <summary>
    ''' Returns True only if no session was skipped, every upload succeeded and no exception
    ''' occurred. Text is appended to result, so anything the caller already put there is kept.
    ''' </summary>
    Public Shared Function Generate(ByVal theDate As Date, ByRef result As String) As Boolean
        Dim sb As New Text.StringBuilder
        Dim res As Boolean = True

        Dim filename As String = ""
        Dim prixArticle As Nullable(Of Decimal)
        Dim remise As Decimal
        Dim codebarre As String

        ' A single builder is reused for every record, so each record starts with Clean before its
        ' fields are added.
        Dim sepTV As New cStringSeparator(";")

        _cxString = String.Format("Server={0};Database={1};User id=sa;Password=PASSWORD_PLACEHOLDER", My.Settings.ServerName, My.Settings.DBName)

        Try

            ' Selection des caisse journée
            Using dc As New dcCaisseDataContext(_cxString)

                Dim quyCaisse = From c In dc.Caisses Where c.date = theDate

                For Each cai In quyCaisse

                    sepTV.Clean()

                    ' On vérifie si le magasin est toujours enregistré
                    ' dans les nouvelles caisses.
                    If Not def.CaisseList.ContainsKey(cai.idMag) Then
                        ' An unknown store only marks the run as failed. The other sessions are
                        ' still processed.
                        result &= String.Format("identifiant de caisse {0} non trouvé", cai.idMag) & vbNewLine
                        res = False

                        Continue For
                    End If

                    Dim fileIndex As Integer = 1

                    ' Tries increasing indexes until the name is free, so earlier files are never
                    ' overwritten. For example, if the 0001 and 0002 files exist for that store
                    ' and date, the 0003 file is used.
                    Do
                        filename = String.Format("TV{0}{1:ddMMyyyy}{2:D4}.PAQ", def.CaisseList(cai.idMag), cai.date, fileIndex)
                        If Not File.Exists(GenerationDirectory & filename) Then
                            Exit Do
                        End If
                        fileIndex += 1
                    Loop

                    result &= String.Format("Génération de {0}", filename) & vbNewLine

                    ' One buffer per session, so each file holds only its own session's records.
                    sb.Clear()

                    sepTV.AddElement("<ENTETE>")
                    sepTV.AddElement("EXP")
                    sepTV.AddElement("  ")
                    sepTV.AddElement("005.000")
                    ' The header carries the time of generation (Now), while ticket records carry
                    ' the session date.
                    sepTV.AddElementFormat("{0:dd/MM/yyyy}", Now)
                    sepTV.AddElementFormat("{0:HH:mm:ss}", Now)
                    sepTV.AddElement(def.CaisseList(cai.idMag))
                    sepTV.AddElement(" ")
                    sepTV.AddElement("FRTV")
                    sepTV.AddElement(" ")
                    sepTV.AddElement("        ")

                    sb.AppendLine(sepTV.Build)


                    Dim quyTicket = From t In dc.Tickets Where t.idCaisse = cai.id

                    ' Fichier Ticket. Une ligne par ticket
                    For Each tick In quyTicket

                        sepTV.Clean()
                        sepTV.AddElement("TV")
                        sepTV.AddElementFormat("F{0}", def.CaisseList(cai.idMag))
                        ' Ticket id padded to nine digits, so 4521 gives 000004521.
                        sepTV.AddElementFormat("{0:D9}", tick.id)
                        sepTV.AddElement("FRFR")
                        sepTV.AddElement("ET")
                        sepTV.AddElementFormat("{0:dd/MM/yyyy}", cai.date)
                        sepTV.AddElementFormat("{0}", def.CaisseList(cai.idMag)) ' n° vendeur dans ce cas
                        sepTV.AddElement("")
                        sepTV.AddElement("EUR")
                        sepTV.AddElement("1934")
                        sepTV.AddElement("1")
                        sepTV.AddElement("0")
                        sepTV.AddElement("VE")
                        sepTV.AddElement("FR")
                        sepTV.AddElement("T001G")
                        sepTV.AddElement("")
                        sepTV.AddElement("PVFR")
                        sepTV.AddElement("")
                        ' Ticket time as seconds since midnight. For 14:05:30 this is 14*3600 +
                        ' 5*60 + 30 = 50730.
                        sepTV.AddElementFormat("{0}", (tick.heure.Hour * 3600 + tick.heure.Minute * 60 + tick.heure.Second))
                        sepTV.AddElementFormat("{0:D9}", tick.id)

                        sb.AppendLine(sepTV.Build)

                        ' numLigne counts only article lines, so LT records are numbered 1..n
                        ' without gaps even when discount lines are mixed in.
                        Dim numLigne As Integer = 0
                        Dim ttcRemises As Decimal = 0
                        Dim ssQuyLigne = From l In dc.TicketLignes Where l.idTicket = tick.id

                        ' Fichier ligne. Une ligne par article
                        For Each ln In ssQuyLigne
                            ' Si le code article n'existe pas c'est une remise à la caisse
                            If ln.Article Is Nothing Then
                                ' Till discounts are not written as LT records. Their absolute
                                ' values are collected here and later subtracted from the
                                ' settlement total.
                                ttcRemises += Math.Abs(ln.pVente)
                            Else
                                numLigne += 1
                                ' Pris en compte de la remise à la ligne.
                                ' Si la remise est négative (ligne offerte à 0.00 Euros par la caisse)
                                ' On prend le montant article à 0.00 Euros.
                                If ln.remise < 0 Then
                                    ' The line price is spread over the quantity and rounded half
                                    ' away from zero. For example, pVente 12 and quantite 3 give
                                    ' 4.00 with no line discount.
                                    prixArticle = Math.Round(Math.Abs(ln.pVente) / ln.quantite, 2, MidpointRounding.AwayFromZero) ' colonne AN
                                    remise = 0
                                Else
                                    ' The discount is added back to get the pre-discount unit
                                    ' price. For example, pVente 18, remise 2 and quantite 2 give
                                    ' (18+2)/2 = 10.00, with 2 in the discount column.
                                    prixArticle = Math.Round(Math.Abs(ln.pVente + ln.remise.GetValueOrDefault) / ln.quantite, 2, MidpointRounding.AwayFromZero) ' colonne AN
                                    remise = Math.Abs(ln.remise.GetValueOrDefault) ' colonne AP
                                End If

                                Try
                                    ' A 13-character code loses its first character and keeps the
                                    ' next 12. Any other length is used as is.
                                    If ln.Article.codeB_EAN.Length = 13 Then
                                        codebarre = ln.Article.codeB_EAN.Substring(1, 12)
                                    Else
                                        codebarre = ln.Article.codeB_EAN
                                    End If
                                Catch ex As Exception
                                    result &= String.Format("Erreur de génération: {0}", ex.ToString) & vbNewLine
                                    result &= String.Format("Ticket  {0}" & vbNewLine, tick.id)
                                    result &= String.Format("Ligne  {0}" & vbNewLine, ln.id)
                                    ' This leaves Generate at once: the current session's file is
                                    ' not written and later sessions are not processed.
                                    Return False
                                End Try

                                sepTV.Clean()
                                sepTV.AddElement("TV")
                                sepTV.AddElementFormat("F{0}", def.CaisseList(cai.idMag))
                                sepTV.AddElementFormat("{0:D9}", tick.id)
                                sepTV.AddElement("FRFR")
                                sepTV.AddElement("LT")
                                sepTV.AddElementFormat("{0}", numLigne)
                                sepTV.AddElement("")
                                sepTV.AddElementFormat("{0}", codebarre)
                                sepTV.AddElement("")
                                ' The quantity takes the price's sign, so a negative price line
                                ' gives a negative quantity and a zero price gives 0.
                                sepTV.AddElementFormat("{0}", ln.quantite * Math.Sign(ln.pVente))
                                ' Decimal.ToString follows the current culture, so commas are
                                ' replaced to always emit a dot as decimal separator.
                                sepTV.AddElement(prixArticle.ToString.Replace(",", ".")) ' Prix article TTC
                                sepTV.AddElement(remise.ToString.Replace(",", ".")) ' Remise à la ligne (système EPS)
                                sepTV.AddElement("")
                                sepTV.AddElement("")
                                sepTV.AddElement("20.00")
                                sepTV.AddElement("")
                                sepTV.AddElement(prixArticle.ToString.Replace(",", ".")) ' Prix du magasin avant remise (remise à la ligne pas vue par la comptable)
                                sepTV.AddElement("")

                                sb.AppendLine(sepTV.Build)
                            End If

                        Next

                        ' réglements
                        Dim ttcRegl As Decimal = 0
                        Dim ssQuyReglt = From r In dc.TicketReglements Where r.idTicket = tick.id

                        For Each reg In ssQuyReglt
                            ttcRegl += reg.montant
                        Next

                        ' Net amount paid after till discounts. For example, payments totalling 50
                        ' and a discount line of -5 give 45.
                        ttcRegl -= ttcRemises

                        ' Fichier réglement. Une ligne par réglement
                        sepTV.Clean()
                        sepTV.AddElement("TV")
                        sepTV.AddElementFormat("F{0}", def.CaisseList(cai.idMag))
                        sepTV.AddElementFormat("{0:D9}", tick.id)
                        sepTV.AddElement("FRFR")
                        sepTV.AddElement("LM")
                        sepTV.AddElement("ES")
                        sepTV.AddElement("EUR")
                        sepTV.AddElement("1")
                        sepTV.AddElement("1")
                        sepTV.AddElement("0")
                        sepTV.AddElement("")
                        sepTV.AddElement("")
                        sepTV.AddElement(ttcRegl.ToString.Replace(",", "."))
                        sepTV.AddElement("True")

                        sb.AppendLine(sepTV.Build)


                    Next

                    ' Written only after all tickets of the session are built. A missing directory
                    ' or write error here lands in the outer Catch.
                    File.WriteAllText(GenerationDirectory & filename, sb.ToString)

                    If My.Settings.FTPTransfer Then
                        ' A failed upload marks the run as failed, but the next sessions are still
                        ' generated.
                        If Not Transfer(filename, result) Then res = False
                    End If
                Next
            End Using

        Catch ex As Exception
            ' Any exception here ends the loop over sessions. Files already written stay on disk.
            result &= String.Format("Erreur de génération: {0}", ex.ToString) & vbNewLine
            res = False
        End try
        Return res
    End Function

    ''' <summary>
    ''' Uploads one generated file into the remote Sales folder. Returns False, with the exception
    ''' text added to result, if connecting, deleting or uploading throws.
    ''' </summary>
    Private Shared Function Transfer(ByVal fileName As String, ByRef result As String) As Boolean
        Dim retVal As Boolean
        Using ftp As New FTPConnection()
            ftp.ServerAddress = My.Settings.FTPServer
            ftp.ServerPort = 21 ' default port is 21
            ftp.UserName = My.Settings.FTPUser
            ftp.Password = My.Settings.FTPPass
            ftp.Timeout = 10000
            Dim remoteFile As String = "Sales/" & fileName
            result &= String.Format("Transfert de {0}", fileName) & vbNewLine
            Try
                ftp.Connect()
                ' A remote file with the same name is deleted before the upload.
                If ftp.Exists(remoteFile) Then
                    ftp.DeleteFile(remoteFile)
                End If
                ftp.UploadFile(GenerationDirectory & fileName, remoteFile)
                retVal = True
            Catch ex As Exception
                result &= String.Format("Erreur de transfert: {0}", ex.ToString) & vbNewLine
                retVal = False
            Finally
                ' Closes only an open connection, whether or not the upload succeeded, before the
                ' Using block disposes the object.
                If ftp.IsConnected Then ftp.Close()
            End Try

        End Using
        Return retVal
    End Function

End Class
