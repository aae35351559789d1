' Turns a MELBEREN measurement feature into a CSV feature row and provides private vector helpers
' built on PCDLRN DmisMatrix objects. The constructor copies the feature's identity, vectors,
' nominal coordinates, texts and file names into the CSV columns.
' Create_InternalDMISMatrix_HitPattern builds a coordinate frame from a level vector, a rotate
' vector and a centre. Get_RotatedVectorInCADRefernce rotates a given matrix by an angle,
' transforms a vector forward through it, undoes the rotation and transforms the result back,
' using the two Transform helpers for each step. Every method catches its own exceptions, shows
' them in a warning box and still returns a value.
Imports System.Windows
Imports Common.BasisKlassen
Imports Common.CommonEnumerations
Imports Common.Math.SOLLETIX
Imports Common.ProcessThePPCommands
Imports Common.ProcessIPDFile
Imports Common.ProcessINSFile.FidesLineCollection
Imports Common.GUILocalization
Imports CommunityToolkit.Mvvm.ComponentModel

Namespace ProcessINSFile
    Partial Public Class ClsCSVFeature
        Implements ICSVFeature

#Region "Konstruktoren"
        ''' <summary>
        ''' Leaves every column and property at its default, for callers that fill the row
        ''' themselves.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Any exception is shown in a message box and swallowed, so the object can come back with
        ''' only the columns set before the failure.
        ''' </summary>
        Public Sub New(ByVal MELBERENFeature As MELBERENFeature)
            Try
                With MELBERENFeature
                    Attr1 = String.Empty                            'Fastenabschnitt1
                    CSVFeatureName = .ID                            'ID
                    CSVFeatureType = .Featuretyp                    'Featuretyp

                    ' Vector columns are written as fixed-point strings with seven decimals, e.g.
                    ' 0.5 becomes "0.5000000", with the current culture's decimal separator; the
                    ' rotation-vector columns stay empty.
                    I = .XHauptVec.ToString("F7")                   'X-Hauptvektor
                    I1 = .XNebenachseVec.ToString("F7")             'X-Nebenvektor
                    I2 = String.Empty                               'X-Rotationsvektor

                    J = .YHauptVec.ToString("F7")                   'Y-Hauptvektor
                    J1 = .YNebenachseVec.ToString("F7")             'Y-Nebenvektor
                    J2 = String.Empty                               'Y-Rotationsvektor

                    K = .ZHauptVec.ToString("F7")                   'Z-Hauptvektor
                    K1 = .ZNebenachseVec.ToString("F7")             'Z-Nebenvektor
                    K2 = String.Empty                               'Z-Rotationsvektor

                    ' Nominal, point-tolerance and surface-tolerance blocks start as new empty
                    ' objects and are not filled from the feature here.
                    MST = New oCSV_MST                              'Nennwert beim MELBEREN bei "flacher" edatei liegt immer auf ZZ
                    TG = New CSV_TG                                 'Toleranzen zum Punkt beim MELBEREN
                    TOL = New CSV_TOL                               'Toleranzen Fläche und Fläsche-Fläsche Abstand

                    TXT = New CSV_TXT                               'Ersatzmerkmale für Fastenabschnitt
                    ' Exactly three text entries are added in fixed order T1, T2, T3, with Nothing
                    ' replaced by an empty string, so readers can rely on the index of each entry.
                    TXT.Items.Add(If(.T1, String.Empty))            'Alternativanweisungen
                    TXT.Items.Add(If(.T2, String.Empty))            'Launchtext
                    TXT.Items.Add(If(.T3, String.Empty))            'HelpStatus


                    TXTName = String.Empty


                    ' The unflipped copies take the source vector values directly instead of the
                    ' formatted strings, keeping the values as they were before any later
                    ' flipping.
                    IUnflipped = .XHauptVec
                    JUnflipped = .YHauptVec
                    KUnflipped = .ZHauptVec
                    I1Unflipped = .XNebenachseVec
                    J1Unflipped = .YNebenachseVec
                    K1Unflipped = .ZNebenachseVec
                    I2Unflipped = String.Empty
                    J2Unflipped = String.Empty
                    K2Unflipped = String.Empty

                    X = .XVal
                    Y = .YVal
                    Z = .ZVal

                    PCDFeatureFeatureType = .PCDFeaturetyp
                    PCDFeatureTypePicture = .BMP

                    CSVFileName = .InspectionFileName
                    CSVFullFileName = .InspectionFullFileName

                End With

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Sub New()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
        End Sub
#End Region


        ''' <summary>
        ''' Rotierter Vektor im CAD-Bezug zurückgeben....
        ''' </summary>
        ''' <param name="LocalKS"></param>
        ''' <param name="VectorToRotate"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        ''' 
        Private Function Get_RotatedVectorInCADRefernce(ByVal LocalKS As PCDLRN.DmisMatrix, ByVal VectorToRotate As Vektor3, ByVal Angle As Double) As Vektor3
            ' If an exception occurs, this freshly constructed vector is what the caller receives.
            Dim retVal As New Vektor3

            Try


                ' Set to Nothing, so the enum keeps its default value when the level axis matches
                ' none of the six cases below.
                Dim PlnTyp As PCDLRN.ENUM_PLANE_TYPE
                'DmisMatrix aktivieren...
                PlnTyp = Nothing

                ' Maps the global level axis to the plane the rotation runs in: X goes to XMINUS
                ' and negative X to XPLUS, while Y and Z keep their own sign.
                Select Case MathAttibutesMTA.PCDLevelAxis
                    Case PCDLRN.ENUM_AXIS_TYPE.ENUM_X_TYPE
                        PlnTyp = PCDLRN.ENUM_PLANE_TYPE.XMINUS
                    Case PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_X_TYPE
                        PlnTyp = PCDLRN.ENUM_PLANE_TYPE.XPLUS
                    Case PCDLRN.ENUM_AXIS_TYPE.ENUM_Y_TYPE
                        PlnTyp = PCDLRN.ENUM_PLANE_TYPE.YPLUS
                    Case PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_Y_TYPE
                        PlnTyp = PCDLRN.ENUM_PLANE_TYPE.YMINUS
                    Case PCDLRN.ENUM_AXIS_TYPE.ENUM_Z_TYPE
                        PlnTyp = PCDLRN.ENUM_PLANE_TYPE.ZPLUS
                    Case PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_Z_TYPE
                        PlnTyp = PCDLRN.ENUM_PLANE_TYPE.ZMINUS
                End Select


                'DmisMatrix gemäß übergebenem Winkel drehen...
                LocalKS.RotateByAngle(Angle, PlnTyp)

                ' Forward transform runs through the rotated matrix; the matrix is then rotated by
                ' the negative angle and the backward transform runs through that restored matrix.
                ' The caller's LocalKS is changed in place, so this ends with it back in its
                ' starting orientation only when every step succeeds.
                Dim RotatedVector As New Vektor3
                RotatedVector = Transform_VectorForward_CADToPart_HitPattern(LocalKS, VectorToRotate)
                LocalKS.RotateByAngle(-Angle, PlnTyp)
                retVal = Transform_VectorBackward_CADToPart_HitPattern(LocalKS, RotatedVector)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Get_RotatedVectorInCADRefernce()", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return retVal
        End Function


        ''' <summary>
        ''' Copies the vector into a PCDLRN PointData, transforms it with the ROTATION_TYPE option
        ''' in the ZPLUS plane and copies the I, J, K result back; curVector is passed ByRef but is
        ''' only read.
        ''' </summary>
        Private Function Transform_VectorForward_CADToPart_HitPattern(ByVal curCADToPartDMISMatrix As PCDLRN.DmisMatrix, ByRef curVector As Vektor3) As Vektor3
            Dim retVal As New Vektor3
            Try
                Dim tmpVector As PCDLRN.PointData = CType(New PCDLRN.PointData, PCDLRN.PointData)
                tmpVector.IJK(curVector.I, curVector.J, curVector.K)

                ' ROTATION_TYPE requests the rotational part of the matrix, which fits a direction
                ' vector rather than a point.
                curCADToPartDMISMatrix.TransformDataForward(tmpVector, PCDLRN.ENUM_TRANSFORMATION_TYPES.ROTATION_TYPE, PCDLRN.ENUM_PLANE_TYPE.ZPLUS)

                retVal.IJK(tmpVector.I, tmpVector.J, tmpVector.K)
            Catch ex As Exception
                MessageBox.Show(ex.Message, "Transform_VectorForward_CADToPart", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return retVal
        End Function

        ''' <summary>
        ''' Mirror of the forward helper: same copy-in and copy-out steps, but calling
        ''' TransformDataBack, so the two undo each other through the same matrix.
        ''' </summary>
        Private Function Transform_VectorBackward_CADToPart_HitPattern(ByVal curCADToPartDMISMatrix As PCDLRN.DmisMatrix, ByRef curVector As Vektor3) As Vektor3
            Dim retVal As New Vektor3

            Try
                Dim tmpVector As PCDLRN.PointData = CType(New PCDLRN.PointData, PCDLRN.PointData)
                tmpVector.IJK(curVector.I, curVector.J, curVector.K)

                curCADToPartDMISMatrix.TransformDataBack(tmpVector, PCDLRN.ENUM_TRANSFORMATION_TYPES.ROTATION_TYPE, PCDLRN.ENUM_PLANE_TYPE.ZPLUS)

                retVal.IJK(tmpVector.I, tmpVector.J, tmpVector.K)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Transform_VectorBackward_CADToPart", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try
            Return retVal
        End Function

        ''' <summary>
        ''' Builds a frame whose origin is Center. The level vector fills the axis slot named by
        ''' LevelAxis, the rotate vector fills the slot named by RotateAxis, and the remaining slot
        ''' is their cross product, ordered so the frame is right-handed. Example: level Z with
        ''' (0,0,1) and rotate X with (1,0,0) gives primary (1,0,0), secondary Z×X = (0,1,0) and
        ''' tertiary (0,0,1).
        ''' </summary>
        Private Function Create_InternalDMISMatrix_HitPattern(ByVal LevelVector As Vektor3,
                                                              ByVal Center As Common.Math.SOLLETIX.Point,
                                                              ByVal RotateVector As Vektor3,
                                                              ByVal LevelAxis As PCDLRN.ENUM_AXIS_TYPE,
                                                              ByVal RotateAxis As PCDLRN.ENUM_AXIS_TYPE) As PCDLRN.DmisMatrix

            Dim newMatrix As PCDLRN.DmisMatrix = CType(New PCDLRN.DmisMatrix, PCDLRN.DmisMatrix)

            Dim newPrimaryAxis As PCDLRN.PointData
            Dim newSecondaryAxis As PCDLRN.PointData
            Dim newTertiaryAxis As PCDLRN.PointData
            Dim newOrigin As PCDLRN.PointData

            Try
                newPrimaryAxis = CType(New PCDLRN.PointData, PCDLRN.PointData)
                newSecondaryAxis = CType(New PCDLRN.PointData, PCDLRN.PointData)
                newTertiaryAxis = CType(New PCDLRN.PointData, PCDLRN.PointData)
                newOrigin = CType(New PCDLRN.PointData, PCDLRN.PointData)
                newOrigin.XYZ(Center.X, Center.Y, Center.Z)
                ' Both inputs are normalized, but the rotate vector is not made perpendicular to
                ' the level vector, so the cross-product axis has unit length only when the two
                ' inputs are perpendicular.
                LevelVector = LevelVector.Normalize()
                RotateVector = RotateVector.Normalize

                Dim tmpVec As New Vektor3
                Select Case LevelAxis
                    ' For negative axis types the vector is reversed before it is placed, so a
                    ' NEG_Z level axis with (0,0,1) stores (0,0,-1) as the tertiary axis.
                    Case PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_X_TYPE, PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_Y_TYPE, PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_Z_TYPE
                        LevelVector = LevelVector.Reverse
                End Select

                Select Case RotateAxis
                    Case PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_X_TYPE, PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_Y_TYPE, PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_Z_TYPE
                        RotateVector = RotateVector.Reverse
                End Select

                ' When LevelAxis and RotateAxis share the same base axis, no inner case matches
                ' and two of the three axes remain as freshly created PointData.
                Select Case LevelAxis
                    Case PCDLRN.ENUM_AXIS_TYPE.ENUM_X_TYPE, PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_X_TYPE
                        newPrimaryAxis.IJK(LevelVector.I, LevelVector.J, LevelVector.K)

                        Select Case RotateAxis
                            Case PCDLRN.ENUM_AXIS_TYPE.ENUM_Y_TYPE, PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_Y_TYPE
                                newSecondaryAxis.IJK(RotateVector.I, RotateVector.J, RotateVector.K)
                                ' X×Y gives Z, so the cross product here fills the tertiary axis;
                                ' swapping the operands would flip it and give a left-handed
                                ' frame.
                                tmpVec = Structures.Vektor3.Cross(LevelVector, RotateVector)
                                newTertiaryAxis.IJK(tmpVec.I, tmpVec.J, tmpVec.K)
                            Case PCDLRN.ENUM_AXIS_TYPE.ENUM_Z_TYPE, PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_Z_TYPE
                                newTertiaryAxis.IJK(RotateVector.I, RotateVector.J, RotateVector.K)
                                ' Z×X gives Y, so the operands are rotate then level to keep the
                                ' secondary axis pointing the right way.
                                tmpVec = Structures.Vektor3.Cross(RotateVector, LevelVector)
                                newSecondaryAxis.IJK(tmpVec.I, tmpVec.J, tmpVec.K)
                        End Select

                    Case PCDLRN.ENUM_AXIS_TYPE.ENUM_Y_TYPE, PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_Y_TYPE
                        newSecondaryAxis.IJK(LevelVector.I, LevelVector.J, LevelVector.K)

                        Select Case RotateAxis
                            Case PCDLRN.ENUM_AXIS_TYPE.ENUM_X_TYPE, PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_X_TYPE
                                newPrimaryAxis.IJK(RotateVector.I, RotateVector.J, RotateVector.K)
                                ' X×Y gives Z, so the rotate vector, which sits on X here, comes
                                ' first.
                                tmpVec = Structures.Vektor3.Cross(RotateVector, LevelVector)
                                newTertiaryAxis.IJK(tmpVec.I, tmpVec.J, tmpVec.K)
                            Case PCDLRN.ENUM_AXIS_TYPE.ENUM_Z_TYPE, PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_Z_TYPE
                                newTertiaryAxis.IJK(RotateVector.I, RotateVector.J, RotateVector.K)
                                ' Y×Z gives X for the primary axis, with the level vector on Y
                                ' first.
                                tmpVec = Structures.Vektor3.Cross(LevelVector, RotateVector)
                                newPrimaryAxis.IJK(tmpVec.I, tmpVec.J, tmpVec.K)
                        End Select

                    Case PCDLRN.ENUM_AXIS_TYPE.ENUM_Z_TYPE, PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_Z_TYPE
                        newTertiaryAxis.IJK(LevelVector.I, LevelVector.J, LevelVector.K)

                        Select Case RotateAxis
                            Case PCDLRN.ENUM_AXIS_TYPE.ENUM_X_TYPE, PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_X_TYPE
                                newPrimaryAxis.IJK(RotateVector.I, RotateVector.J, RotateVector.K)
                                ' Z×X gives Y, with the level vector on Z first.
                                tmpVec = Structures.Vektor3.Cross(LevelVector, RotateVector)
                                newSecondaryAxis.IJK(tmpVec.I, tmpVec.J, tmpVec.K)
                            Case PCDLRN.ENUM_AXIS_TYPE.ENUM_Y_TYPE, PCDLRN.ENUM_AXIS_TYPE.ENUM_NEG_Y_TYPE
                                newSecondaryAxis.IJK(RotateVector.I, RotateVector.J, RotateVector.K)
                                ' Y×Z gives X, with the rotate vector on Y first.
                                tmpVec = Structures.Vektor3.Cross(RotateVector, LevelVector)
                                newPrimaryAxis.IJK(tmpVec.I, tmpVec.J, tmpVec.K)
                        End Select
                End Select

                ' All three axes and the origin are assigned only after the whole case analysis
                ' has run.
                newMatrix.PrimaryAxis = newPrimaryAxis
                newMatrix.SecondaryAxis = newSecondaryAxis
                newMatrix.TertiaryAxis = newTertiaryAxis
                newMatrix.Offset = newOrigin

            Catch ex As Exception
                MessageBox.Show(ex.Message, "Create_InternalDMISMatrix", MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

            ' Returned even after an exception, in which case some or all of the axes and the
            ' offset may not have been assigned.
            Return newMatrix
        End Function

    End Class
End Namespace
