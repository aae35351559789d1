' Keeps a serializable list of AvailableESF entries, each identified by a two-letter ID, and makes
' sure a fixed set of IDs is present with both the tactile and the optical flag set.
' XmlDeserialize reads a saved list, or starts with an empty one, and then runs InitNew. InitNew
' appends any missing ID with its type and overwrites the flags of entries already present.
' FindByMP is the lookup used by InitNew and by VerifyIfAvailableAsOpticalESF, which maps a
' feature's measuring strategy name to an entry in the list owned by the feature's parent
' collection. Failures are shown in message boxes instead of being thrown, so callers get Nothing
' or False.
Imports System.Windows
Imports Common.ProcessINSFile.ProcessINSFile

<Serializable()> Public Class AvailableESFsOptical
    Inherits ObjectModel.Collection(Of AvailableESF)

    Protected _AA As AvailableESF

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor. It leaves the list empty, so InitNew
    ''' must run before the default IDs are present.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' XmlSerializer writes only the items of a collection class, not its other public properties,
    ''' so AA is not restored from a file. XmlDeserialize sets it again by calling InitNew.
    ''' </summary>
    Public Property AA As AvailableESF
        Get
            Return _AA
        End Get
        Set(value As AvailableESF)
            _AA = value
        End Set
    End Property

    ''' <summary>
    ''' Each ID is looked up first and added only when absent, so a second call appends nothing, and
    ''' new entries are appended in the order of the blocks below. Entries loaded from a file keep
    ''' their position and type but always end up with both flags True. If the list holds two
    ''' entries with the same ID, FindByMP reports the error and returns Nothing, so InitNew appends
    ''' one more entry with that ID.
    ''' </summary>
    Public Sub InitNew()

        Try

            ' Assigned through the property so that _AA refers to the same object as the list
            ' item.
            AA = FindByMP("AA") ' Axx
            If (AA Is Nothing) Then
                ' The blocks assign types as follows: AA and AC are POINT, BA through BP are
                ' CONTOURPOINT, CA through II are HOLE, and LA through LG are STANDARDPART.
                Dim nAECS = New AvailableESF("AA", ENUM_AVAILABLE_ESFTYPE.POINT)
                Add(nAECS)
                ' Add appends at the end, so the last index is the entry just created, and the
                ' flag assignments below change the object stored in the list.
                AA = Items(Me.Count - 1)
            End If
            ' Set for existing entries too, so flag values read from a file are replaced by True.
            AA.IsAvailableTactile = True
            AA.IsAvailableOptical = True

            Dim AC As AvailableESF = FindByMP("AC") ' Axy
            If (AC Is Nothing) Then
                Dim nAC As New AvailableESF("AC", ENUM_AVAILABLE_ESFTYPE.POINT)
                Add(nAC)
                AC = Items(Me.Count - 1)
            End If
            AC.IsAvailableTactile = True
            AC.IsAvailableOptical = True

            Dim BA As AvailableESF = FindByMP("BA") ' Bxx
            If (BA Is Nothing) Then
                Dim nBA As New AvailableESF("BA", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT)
                Add(nBA)
                BA = Items(Me.Count - 1)
            End If
            BA.IsAvailableTactile = True
            BA.IsAvailableOptical = True

            Dim BD As AvailableESF = FindByMP("BD") ' Bxy
            If (BD Is Nothing) Then
                Dim nBD As New AvailableESF("BD", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT)
                Add(nBD)
                BD = Items(Me.Count - 1)
            End If
            BD.IsAvailableTactile = True
            BD.IsAvailableOptical = True

            Dim BF As AvailableESF = FindByMP("BF")
            If (FindByMP("BF") Is Nothing) Then
                Dim nBF As New AvailableESF("BF", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT)
                Add(nBF)
                BF = Items(Me.Count - 1)
            End If
            BF.IsAvailableTactile = True
            BF.IsAvailableOptical = True

            Dim BH As AvailableESF = FindByMP("BH")
            If (FindByMP("BH") Is Nothing) Then
                Dim nBH As AvailableESF = New AvailableESF("BH", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT)
                Add(nBH)
                BH = Items(Me.Count - 1)
            End If
            BH.IsAvailableTactile = True
            BH.IsAvailableOptical = True

            Dim BK As AvailableESF = FindByMP("BK")
            If (BK Is Nothing) Then
                Dim nBK As New AvailableESF("BK", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT)
                Add(nBK)
                BK = Items(Me.Count() - 1)
            End If
            BK.IsAvailableTactile = True
            BK.IsAvailableOptical = True

            Dim BM As AvailableESF = FindByMP("BM")
            If (BM Is Nothing) Then
                Dim nBM As New AvailableESF("BM", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT)
                Add(nBM)
                BM = Items(Me.Count() - 1)
            End If
            BM.IsAvailableTactile = True
            BM.IsAvailableOptical = True

            Dim BN As AvailableESF = FindByMP("BN")
            If (BN Is Nothing) Then
                Dim nBN As New AvailableESF("BN", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT)
                Add(nBN)
                BN = Items(Me.Count() - 1)
            End If
            BN.IsAvailableTactile = True
            BN.IsAvailableOptical = True

            Dim BP As AvailableESF = FindByMP("BP")
            If (BP Is Nothing) Then
                Dim nBP As New AvailableESF("BP", ENUM_AVAILABLE_ESFTYPE.CONTOURPOINT)
                Add(nBP)
                BP = Items(Me.Count() - 1)
            End If
            BP.IsAvailableTactile = True
            BP.IsAvailableOptical = True

            Dim CA As AvailableESF = FindByMP("CA")
            If (CA Is Nothing) Then
                Dim nCA As New AvailableESF("CA", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nCA)
                CA = Items(Me.Count() - 1)
            End If
            CA.IsAvailableTactile = True
            CA.IsAvailableOptical = True

            Dim CB As AvailableESF = FindByMP("CB")
            If (CB Is Nothing) Then
                Dim nCB As New AvailableESF("CB", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nCB)
                CB = Items(Me.Count() - 1)
            End If
            CB.IsAvailableTactile = True
            CB.IsAvailableOptical = True

            Dim CD As AvailableESF = FindByMP("CD")
            If (CD Is Nothing) Then
                Dim nCD As New AvailableESF("CD", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nCD)
                CD = Items(Me.Count() - 1)
            End If
            CD.IsAvailableTactile = True
            CD.IsAvailableOptical = True

            Dim DG As AvailableESF = FindByMP("DG")
            If (DG Is Nothing) Then
                Dim nDG As New AvailableESF("DG", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nDG)
                DG = Items(Me.Count() - 1)
            End If
            DG.IsAvailableTactile = True
            DG.IsAvailableOptical = True

            Dim DH As AvailableESF = FindByMP("DH")
            If (DH Is Nothing) Then
                Dim nDH As New AvailableESF("DH", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nDH)
                DH = Items(Me.Count() - 1)
            End If
            DH.IsAvailableTactile = True
            DH.IsAvailableOptical = True

            Dim DI As AvailableESF = FindByMP("DI")
            If (DI Is Nothing) Then
                Dim nDI As New AvailableESF("DI", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nDI)
                DI = Items(Me.Count() - 1)
            End If
            DI.IsAvailableTactile = True
            DI.IsAvailableOptical = True

            Dim EG As AvailableESF = FindByMP("EG")
            If (EG Is Nothing) Then
                Dim nEG As New AvailableESF("EG", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nEG)
                EG = Items(Me.Count() - 1)
            End If
            EG.IsAvailableTactile = True
            EG.IsAvailableOptical = True

            Dim EH As AvailableESF = FindByMP("EH")
            If (EH Is Nothing) Then
                Dim nEH As New AvailableESF("EH", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nEH)
                EH = Items(Me.Count() - 1)
            End If
            EH.IsAvailableTactile = True
            EH.IsAvailableOptical = True

            Dim EI As AvailableESF = FindByMP("EI")
            If (EI Is Nothing) Then
                Dim nEI As New AvailableESF("EI", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nEI)
                EI = Items(Me.Count() - 1)
            End If
            EI.IsAvailableTactile = True
            EI.IsAvailableOptical = True

            Dim GA As AvailableESF = FindByMP("GA")
            If (GA Is Nothing) Then
                Dim nGA As New AvailableESF("GA", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nGA)
                GA = Items(Me.Count() - 1)
            End If
            GA.IsAvailableTactile = True
            GA.IsAvailableOptical = True

            Dim GB As AvailableESF = FindByMP("GB")
            If (GB Is Nothing) Then
                Dim nGB As New AvailableESF("GB", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nGB)
                GB = Items(Me.Count() - 1)
            End If
            GB.IsAvailableTactile = True
            GB.IsAvailableOptical = True

            Dim GD As AvailableESF = FindByMP("GD")
            If (GD Is Nothing) Then
                Dim nGD As New AvailableESF("GD", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nGD)
                GD = Items(Me.Count() - 1)
            End If
            GD.IsAvailableTactile = True
            GD.IsAvailableOptical = True

            Dim HA As AvailableESF = FindByMP("HA")
            If (HA Is Nothing) Then
                Dim nHA As New AvailableESF("HA", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nHA)
                HA = Items(Me.Count() - 1)
            End If
            HA.IsAvailableTactile = True
            HA.IsAvailableOptical = True

            Dim HB As AvailableESF = FindByMP("HB")
            If (HB Is Nothing) Then
                Dim nHB As New AvailableESF("HB", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nHB)
                HB = Items(Me.Count() - 1)
            End If
            HB.IsAvailableTactile = True
            HB.IsAvailableOptical = True

            Dim HD As AvailableESF = FindByMP("HD")
            If (HD Is Nothing) Then
                Dim nHD As New AvailableESF("HD", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nHD)
                HD = Items(Me.Count() - 1)
            End If
            HD.IsAvailableTactile = True
            HD.IsAvailableOptical = True

            Dim IG As AvailableESF = FindByMP("IG")
            If (IG Is Nothing) Then
                Dim nIG As New AvailableESF("IG", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nIG)
                IG = Items(Me.Count() - 1)
            End If
            IG.IsAvailableTactile = True
            IG.IsAvailableOptical = True

            Dim IH As AvailableESF = FindByMP("IH")
            If (IH Is Nothing) Then
                Dim nIH As New AvailableESF("IH", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nIH)
                IH = Items(Me.Count() - 1)
            End If
            IH.IsAvailableTactile = True
            IH.IsAvailableOptical = True

            Dim II As AvailableESF = FindByMP("II")
            If (II Is Nothing) Then
                Dim nII As New AvailableESF("II", ENUM_AVAILABLE_ESFTYPE.HOLE)
                Add(nII)
                II = Items(Me.Count() - 1)
            End If
            II.IsAvailableTactile = True
            II.IsAvailableOptical = True

            Dim LA As AvailableESF = FindByMP("LA")
            If (LA Is Nothing) Then
                Dim nLA As New AvailableESF("LA", ENUM_AVAILABLE_ESFTYPE.STANDARDPART)
                Add(nLA)
                LA = Items(Me.Count() - 1)
            End If
            LA.IsAvailableTactile = True
            LA.IsAvailableOptical = True

            Dim LB As AvailableESF = FindByMP("LB")
            If (LB Is Nothing) Then
                Dim nLB As New AvailableESF("LB", ENUM_AVAILABLE_ESFTYPE.STANDARDPART)
                Add(nLB)
                LB = Items(Me.Count() - 1)
            End If
            LB.IsAvailableTactile = True
            LB.IsAvailableOptical = True

            Dim LC As AvailableESF = FindByMP("LC")
            If (LC Is Nothing) Then
                Dim nLC As New AvailableESF("LC", ENUM_AVAILABLE_ESFTYPE.STANDARDPART)
                Add(nLC)
                LC = Items(Me.Count() - 1)
            End If
            LC.IsAvailableTactile = True
            LC.IsAvailableOptical = True

            Dim LD As AvailableESF = FindByMP("LD")
            If (LD Is Nothing) Then
                Dim nLD As New AvailableESF("LD", ENUM_AVAILABLE_ESFTYPE.STANDARDPART)
                Add(nLD)
                LD = Items(Me.Count() - 1)
            End If
            LD.IsAvailableTactile = True
            LD.IsAvailableOptical = True

            Dim LE As AvailableESF = FindByMP("LE")
            If (LE Is Nothing) Then
                Dim nLE As New AvailableESF("LE", ENUM_AVAILABLE_ESFTYPE.STANDARDPART)
                Add(nLE)
                LE = Items(Me.Count() - 1)
            End If
            LE.IsAvailableTactile = True
            LE.IsAvailableOptical = True

            Dim LF As AvailableESF = FindByMP("LF")
            If (LF Is Nothing) Then
                Dim nLF As New AvailableESF("LF", ENUM_AVAILABLE_ESFTYPE.STANDARDPART)
                Add(nLF)
                LF = Items(Me.Count() - 1)
            End If
            LF.IsAvailableTactile = True
            LF.IsAvailableOptical = True

            Dim LG As AvailableESF = FindByMP("LG")
            If (LG Is Nothing) Then
                Dim nLG As New AvailableESF("LG", ENUM_AVAILABLE_ESFTYPE.STANDARDPART)
                Add(nLG)
                LG = Items(Me.Count() - 1)
            End If
            LG.IsAvailableTactile = True
            LG.IsAvailableOptical = True

        Catch ex As Exception
            ' An exception in any block ends the method, and every ID after that block is neither
            ' added nor flagged.
            MessageBox.Show(ex.Message, "AvailableESFsOptical - Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the entry whose ID equals sMP exactly, case included, after the "TELRILIN_" prefix
    ''' is removed. For example, "TELRILIN_CA" and "CA" both find the entry "CA", while "ca" finds
    ''' nothing. The result is Nothing for a null argument and for no match. It is also Nothing when
    ''' several entries share the ID, because SingleOrDefault then throws and the Catch shows a
    ''' message.
    ''' </summary>
    Public Function FindByMP(sMP As String) As AvailableESF
        Dim oRet As AvailableESF = Nothing
        Try
            ' Checked before StartsWith, which would throw on a null string.
            If (sMP Is Nothing) Then
                oRet = Nothing
                GoTo LPhraseEnd
            End If

            ' Replace removes every occurrence of "TELRILIN_", not just the leading one. Example:
            ' "TELRILIN_AA" becomes "AA".
            If sMP.StartsWith("TELRILIN_") Then
                Dim sNeu = sMP.Replace("TELRILIN_", "")
                sMP = sNeu
            End If

            oRet = (From c In Me Where String.Equals(c.ID, sMP)).SingleOrDefault()
        Catch ex As Exception
            MessageBox.Show(ex.Message, "AvailableESFs - FindByMP()", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
' The null exit and the normal path both end here and return whatever oRet holds.
LPhraseEnd:
        Return oRet
    End Function

    ''' <summary>
    ''' Returns the IsMarkedOptical value of the entry matched to the feature's strategy name, which
    ''' is a separate property from the IsAvailableOptical flag that InitNew sets. The list is read
    ''' through CSVFeature.Parent, so the feature must belong to a ClsCSVFeatures whose
    ''' AvailableESFsOptical is loaded; an exception such as a missing parent is shown as a warning
    ''' and gives False. Example: with MajorVersion 14 and strategy "TELRILIN_CA", the result is the
    ''' CA entry's IsMarkedOptical.
    ''' </summary>
    Public Shared Function VerifyIfAvailableAsOpticalESF(CSVFeature As ClsCSVFeature, _Command As PCDLRN.Command) As Boolean
        Dim bIsAvailableOptical As Boolean = False
        Try
            Dim CSVFeatures As ClsCSVFeatures = CSVFeature.Parent
            Dim aESF As AvailableESF = Nothing
            Dim bOkToContinue As Boolean = False
            ' Below major version 14 no strategy is examined, and the result is False with no
            ' message.
            If (_Command.Application.MajorVersion >= 14) Then
                bOkToContinue = True
                Dim strPLSMessStrategy As String
                strPLSMessStrategy = CSVFeature.GetMessStrategyName()
                ' Only TELRILIN_AA and TELRILIN_CA are mapped here. Any other strategy name shows an
                ' information box and yields False.
                Select Case strPLSMessStrategy
                    Case "TELRILIN_AA"
                        aESF = CSVFeatures.AvailableESFsOptical.FindByMP("AA")
                    Case "TELRILIN_CA"
                        aESF = CSVFeatures.AvailableESFsOptical.FindByMP("CA")
                    Case Else
                        MessageBox.Show("Not yet supported: " & strPLSMessStrategy, "", MessageBoxButton.OK, MessageBoxImage.Information)
                End Select
            End If
            ' aESF stays Nothing for unmapped strategy names and for IDs not in the list, which
            ' leaves the result False.
            If bOkToContinue Then
                If Not (aESF Is Nothing) Then
                    bIsAvailableOptical = aESF.IsMarkedOptical
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "", MessageBoxButton.OK, MessageBoxImage.Warning)
        End Try
        Return bIsAvailableOptical
    End Function


    ''' <summary>
    ''' Writes the list items to the given file, deleting any existing file first, so a failure
    ''' during Serialize leaves no old copy behind. Errors are shown as a warning, not thrown.
    ''' </summary>
    Public Sub XMLSerialize(Dateiname As String)
        Dim Datei As IO.StreamWriter = Nothing
        Try
            Dim FS As New System.Xml.Serialization.XmlSerializer(GetType(AvailableESFsOptical))
            Dim info As New IO.FileInfo(Dateiname)
            If (info.Exists) Then
                info.Delete()
            End If
            Datei = New IO.StreamWriter(Dateiname)
            FS.Serialize(Datei, Me)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "AvailableESFsOptical  - XMLSerialize()", MessageBoxButton.OK, MessageBoxImage.Warning)
        Finally
            ' Flush and Close run in Finally so that the writer releases the file even when
            ' Serialize fails part way.
            If Not (Datei Is Nothing) Then
                Datei.Flush()
                Datei.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns the list read from the file with InitNew applied, or a new list filled by InitNew
    ''' when the file is missing or deserializes to Nothing. If reading throws, the warning is
    ''' shown, the file is deleted so that the next call starts from the defaults, and Nothing is
    ''' returned.
    ''' </summary>
    Public Shared Function XmlDeserialize(Dateiname As String) As AvailableESFsOptical
        Dim oRet As AvailableESFsOptical = Nothing
        Dim oSerializer As Xml.Serialization.XmlSerializer = Nothing
        Dim datei As IO.StreamReader = Nothing
        Dim fin As IO.FileInfo = New IO.FileInfo(Dateiname)
        Try

            oSerializer = New Xml.Serialization.XmlSerializer(GetType(AvailableESFsOptical))
            If (fin.Exists()) Then
                datei = New IO.StreamReader(Dateiname)
                oRet = oSerializer.Deserialize(datei)
            End If

            If (oRet Is Nothing) Then
                oRet = New AvailableESFsOptical()
            End If
            ' Runs for loaded and new lists alike, adding the missing default IDs and setting AA.
            oRet.InitNew()
            ' Leaving the Try through GoTo still runs the Finally block, which closes the reader.
            GoTo LPhraseEnd
        Catch ex As Exception
            MessageBox.Show(ex.Message, "AvailableESFsOptical  - XmlDeserialize()", MessageBoxButton.OK, MessageBoxImage.Warning)
            If Not (datei Is Nothing) Then
                datei.Close()
            End If
            If (fin.Exists) Then fin.Delete()

        Finally
            oSerializer = Nothing
            If Not (datei Is Nothing) Then
                datei.Close()
            End If
        End Try
LPhraseEnd:
        Return oRet
    End Function
End Class
