' Decodes a feature's numeric Layer text into a binary string padded to at least 23 digits. It
' exposes that value as single bits, two extracted bit fields and a mirror flag. All the work is
' done once in the constructor. Empty or non-numeric layer text leaves every property at its
' default value. Which mirror rule applies depends on the parent's
' MTAVersionInformation.IsLayerBitCoded. The three helper functions do the conversions between
' decimal, binary text and Boolean lists.
Imports System.Windows
Imports System.Runtime.CompilerServices
Imports Common.CommonEnumerations
Imports Common.BasisKlassen

Namespace ProcessINSFile

    <Serializable>
    Public Class ClsLayerValviviaExtensions

        Private Const ConstClassName As String = "ClsLayerValviviaExtensions"

        ''' <summary>
        ''' Reads the feature's current Layer each time it is called. The other properties are
        ''' frozen at construction.
        ''' </summary>
        Public ReadOnly Property sLayer As String
            Get
                Return CSVFeature.Layer
            End Get
        End Property

        Public ReadOnly Property MTAVersionInformation As ClsVERInformation

        Public ReadOnly Property sBinärzahl As String

        Public ReadOnly Property DLayer As Integer

        Public ReadOnly Property WertBits4Bis6 As Integer

        Public ReadOnly Property WertBits17Bis21 As Integer

        Public ReadOnly Property BitList As List(Of Boolean)

        Public ReadOnly Property BitListReverse As List(Of Boolean)

        Private ReadOnly CSVFeature As ClsCSVFeature

        Public Sub New()

        End Sub

        Public Sub New(_CSVFeature As ClsCSVFeature)

            Dim NameOfSub As String = $"{ConstClassName} - Sub New()"

            Try

                CSVFeature = _CSVFeature

                ' Leaves all properties at Nothing, 0 or False when there is no numeric layer.
                If String.IsNullOrEmpty(sLayer) OrElse Not IsNumeric(sLayer) Then Exit Sub

                Dim dblDLayer As Integer

                dblDLayer = CInt(sLayer)

                _sBinärzahl = DezimalZuBinär(dblDLayer)
                ' Padding to 23 characters makes sure the Substring calls and the Bit0 to Bit22
                ' reads have characters to index.
                _sBinärzahl = _sBinärzahl.PadLeft(23, "0"c)

                '1) MAP CSV
                Dim sBin4Bis6 As String = sBinärzahl.Substring(16, 3)
                ' String index i holds bit 22 minus i, so indexes 16 to 18 are bits 6 down to 4.
                ' For example, layer 80 pads to sixteen zeros followed by "1010000". Indexes 16 to
                ' 18 give "101", which is 5.
                _WertBits4Bis6 = BinärZuDezimal(sBin4Bis6)

                Dim sBin17Bis21 As String = sBinärzahl.Substring(1, 5)
                ' Indexes 1 to 5 are bits 21 down to 17 of the padded string.
                _WertBits17Bis21 = BinärZuDezimal(sBin17Bis21)

                _BitList = BinärZuBitList(sBinärzahl)
                ' After reversing, index 0 is the least significant bit, which matches the
                ' numbering of Bit0 to Bit22.
                _BitListReverse = BitList.ToArray.Reverse().ToList

                ' Needs CSVFeature.Parent to be set. If it is Nothing, the resulting exception is
                ' caught and every later property stays at its default.
                _MTAVersionInformation = CSVFeature.Parent.MTAVersionInformation

                If MTAVersionInformation IsNot Nothing AndAlso MTAVersionInformation.IsLayerBitCoded Then

                    ' Bit-coded rule: mirror when bit 0 is set and bit 1 is clear. Layer 5 (101)
                    ' mirrors, and layer 3 (11) does not.
                    _IsMarkedToMirror = BitList.Count > 1 AndAlso BitListReverse.Item(0) = True AndAlso BitListReverse.Item(1) = False

                Else

                    'MAP CSV
                    If dblDLayer Mod 2 = 0 Then _IsMarkedToMirror = True

                End If

                ' The 23-digit padding guarantees indexes 0 to 22 exist. Digits above bit 22 are
                ' not exposed as single bits.
                _Bit0 = BitListReverse(0)
                _Bit1 = BitListReverse(1)
                _Bit2 = BitListReverse(2)
                _Bit3 = BitListReverse(3)
                _Bit4 = BitListReverse(4)
                _Bit5 = BitListReverse(5)
                _Bit6 = BitListReverse(6)
                _Bit7 = BitListReverse(7)
                _Bit8 = BitListReverse(8)
                _Bit9 = BitListReverse(9)
                _Bit10 = BitListReverse(10)
                _Bit11 = BitListReverse(11)
                _Bit12 = BitListReverse(12)
                _Bit13 = BitListReverse(13)
                _Bit14 = BitListReverse(14)
                _Bit15 = BitListReverse(15)
                _Bit16 = BitListReverse(16)
                _Bit17 = BitListReverse(17)
                _Bit18 = BitListReverse(18)
                _Bit19 = BitListReverse(19)
                _Bit20 = BitListReverse(20)
                _Bit21 = BitListReverse(21)
                _Bit22 = BitListReverse(22)

            Catch ex As Exception
                MessageBox.Show(ex.Message, NameOfSub, MessageBoxButton.OK, MessageBoxImage.Warning)
            End Try

        End Sub

        Public ReadOnly Property Bit0 As Boolean
        Public ReadOnly Property Bit1 As Boolean
        Public ReadOnly Property Bit2 As Boolean
        Public ReadOnly Property Bit3 As Boolean
        Public ReadOnly Property Bit4 As Boolean
        Public ReadOnly Property Bit5 As Boolean
        Public ReadOnly Property Bit6 As Boolean

        Public ReadOnly Property Bit7 As Boolean
        Public ReadOnly Property Bit8 As Boolean
        Public ReadOnly Property Bit9 As Boolean
        Public ReadOnly Property Bit10 As Boolean
        Public ReadOnly Property Bit11 As Boolean
        Public ReadOnly Property Bit12 As Boolean
        Public ReadOnly Property Bit13 As Boolean
        Public ReadOnly Property Bit14 As Boolean
        Public ReadOnly Property Bit15 As Boolean
        Public ReadOnly Property Bit16 As Boolean
        Public ReadOnly Property Bit17 As Boolean
        Public ReadOnly Property Bit18 As Boolean
        Public ReadOnly Property Bit19 As Boolean
        Public ReadOnly Property Bit20 As Boolean
        Public ReadOnly Property Bit21 As Boolean
        Public ReadOnly Property Bit22 As Boolean


        ''' <summary>
        ''' Builds the binary text from the most significant digit by prepending each remainder and
        ''' halving with integer division. For example, 6 gives "0", then "10", then "110". An input
        ''' of 0 still runs once and gives "0".
        ''' </summary>
        Function DezimalZuBinär(dblDezimal As Double) As String

            Dim result As String = ""
            Do
                result = (dblDezimal Mod 2.0) & result
                dblDezimal = CLng(dblDezimal) \ 2L
            Loop While dblDezimal >= 1
            Return result

        End Function

        ''' <summary>
        ''' Weights each digit by a power of two, starting from the rightmost character. For
        ''' example, "101" gives 1 + 0 + 4 = 5. A character that is not a digit makes Integer.Parse
        ''' throw.
        ''' </summary>
        Function BinärZuDezimal(binärString As String) As Integer

            Dim dezimalWert As Integer = 0
            Dim position As Integer = 0

            For i As Integer = binärString.Length - 1 To 0 Step -1
                Dim ziffer As Integer = Integer.Parse(binärString(i).ToString())
                dezimalWert += ziffer * CInt(System.Math.Pow(2, position))
                position += 1
            Next

            Return dezimalWert
        End Function

        ''' <summary>
        ''' Keeps the digit order of the string, most significant first. At the first character
        ''' other than 0 or 1 it logs to the console and returns the partial list.
        ''' </summary>
        Function BinärZuBitList(binärString As String) As List(Of Boolean)

            Dim bitList As New List(Of Boolean)

            For Each zeichen As Char In binärString
                If zeichen = "1" Then
                    bitList.Add(True)
                ElseIf zeichen = "0" Then
                    bitList.Add(False)
                Else
                    Console.WriteLine("Ungültige Binärzahl: " & binärString)
                    Return bitList
                End If
            Next

            Return bitList

        End Function

        ''' <summary>
        ''' Set only in the constructor. It stays False when the layer is empty or non-numeric, or
        ''' when an exception is caught.
        ''' </summary>
        Public ReadOnly Property IsMarkedToMirror As Boolean

    End Class

End Namespace
