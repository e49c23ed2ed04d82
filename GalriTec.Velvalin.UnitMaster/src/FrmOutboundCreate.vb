' Builds one outbound label for a single machine center from a grid of label/value rows. The
' constructor seeds dgvInputs from the caller's FrmMain fields, and InitializeInputs turns six of
' those rows into drop-down cells. btnCreate_Click then works in this order: it writes every row
' back to the same FrmMain fields, turns the Finished Goods? choice into a numeric thickness and
' computes LF and BF by a per-machine-center formula. It next assembles the item code, checks the
' shared FrmFGOutboundDetails.FGData totals and the material left, and passes the label to
' AddOutboundTile before closing. The three check boxes exclude one another and change both the
' Edge Prep choices and the item code.
Imports RenleTro
Imports RenleTro.Velvalin.Core
Imports RenleTro.Logger
Imports RenleTro.Windows.Forms

''' <summary>
''' Collects one machine-center output, derives LF, BF and the item code, and hands a VelvalinLabel
''' to xFrm.AddOutboundTile. Selections are written back to xFrm fields.
''' </summary>
Public Class FrmOutboundCreate
    ''' <summary>
    ''' Its name picks the formula, the item-code layout and the drop-down contents. ItemCodes, a
    ''' comma-separated list, feeds Edge Prep, OutputQuantityUnit picks the material check, and
    ''' WidthRequired picks the item-code layout.
    ''' </summary>
    Private mMachineCenter As MachineCenter
    ''' <summary>
    ''' The owning main form serves two roles. Its public fields both seed the grid and receive the
    ''' choices on Create, so values persist into the next output. It also supplies CurrentLabelNum,
    ''' MaterialAmtLeft and mInput, and it receives the finished tile.
    ''' </summary>
    Private xFrm As FrmMain
    ''' <summary>
    ''' Only ProdRun is read from it, when filling the UnitMaster record.
    ''' </summary>
    Private mProductionRun As ProductionRunMaster
    ''' <summary>
    ''' FG item codes that are appended to the Edge Prep choices, either for some machine centers or
    ''' while chkFG is checked.
    ''' </summary>
    Private mFGItemCode As List(Of FGItemCode)
    ''' <summary>
    ''' Read only by the item-code choice in btnCreate_Click, where True lets a non-empty mItemCode
    ''' become the whole item code, as chkFG does.
    ''' </summary>
    Private isSameAsPro As Boolean

    ''' <summary>
    ''' One row per value btnCreate_Click reads, starting from the values last chosen on frm; the
    ''' length details start empty for each new output.
    ''' </summary>
    Public Sub New(frm As FrmMain, MachineCenter As MachineCenter, ProductionRun As ProductionRunMaster, FGItemCodes As List(Of FGItemCode))
        InitializeComponent()
        xFrm = frm
        mMachineCenter = MachineCenter
        mProductionRun = ProductionRun
        ' A Nothing list becomes empty, so the loops over mFGItemCode need no null check.
        mFGItemCode = If(FGItemCodes, New List(Of FGItemCode))
        lblMachineCenter.Text = MachineCenter.MachineCenter
        ' btnCreate_Click checks FG totals only when this shared list has entries, so an empty
        ' list means that check is skipped.
        FrmFGOutboundDetails.FGData = New List(Of VelvalinFGDetails)
        ' Each label must match, after Trim, the Case strings in InitializeInputs and
        ' btnCreate_Click exactly. A label changed here alone is silently ignored on Create. The
        ' label-to-field pairing here is mirrored one to one in btnCreate_Click.
        For Each row In {({"Finished Goods?", frm.mThickness}), ({"Priority?", frm.mSpecies}), ({"Box Height", frm.mGrade}), ({"Edge Prep", frm.mItemCode}),
                         ({"Knife Cuts/FIL", frm.mPly}), ({"Input Type:", frm.mNumOfFill}), ({"Common Length", frm.mAvgLength}), ({"PCs", frm.mPieces}),
                         ({"LF", frm.mLF}), ({"BDFT", frm.mBF}), ({"Thickness", frm.mCap}), ({"Fill Width", frm.mFill}), ({"Width", frm.mWidth}),
                         ({"Vendor", frm.mVendor}), ({"Work Center", frm.mWorkCenter}), ({"Counted By", frm.mCountedBy}), ({"Lengths", frm.mLengths})}
            ' A Nothing field shows as an empty text cell, which keeps the later ToString calls on
            ' the value from failing.
            dgvInputs.Rows.Add(row(0), If(row(1), ""))
        Next
        ' Must run after the rows exist, since it replaces cells in them.
        InitializeInputs()
    End Sub

    ''' <summary>
    ''' Replaces the value cell of the six choice rows with a flat combo cell, then gives every
    ''' combo without a value its first item. Only Finished Goods? is seeded from xFrm. The other
    ''' five lose the value the constructor put in the text cell, so they always start at their
    ''' first entry.
    ''' </summary>
    Private Sub InitializeInputs()
        Dim combo As DataGridViewComboBoxCell

        For Each xRow As DataGridViewRow In dgvInputs.Rows
            If xRow.Cells(0).Value Is Nothing Then Continue For
            Select Case xRow.Cells(0).Value.ToString.Trim
                ' All other rows stay plain text cells, which btnCreate_Click reads through its
                ' non-combo branch.
                Case "Finished Goods?", "Priority?", "Box Height", "Edge Prep", "Knife Cuts/FIL", "Input Type:"
                    combo = New DataGridViewComboBoxCell
                    combo.FlatStyle = FlatStyle.Flat
                    Select Case xRow.Cells(0).Value.ToString.Trim
                        Case "Finished Goods?"
                            ' For names containing Cut-Off, Rough Mill i or High Speed, Continue
                            ' For skips the swap. Finished Goods? then stays a text cell and is
                            ' read back through the text branch of btnCreate_Click.
                            If Not mMachineCenter.MachineCenter.Contains("Cut-Off") And
                                Not mMachineCenter.MachineCenter.Contains("Rough Mill i") And
                                    Not mMachineCenter.MachineCenter.Contains("High Speed") Then
                                combo.Items.AddRange({"No", "Rough Trim", "Rough Trim [< 4/4]", "Rough Rip", "Rough Rip [< 8/8]", "SBCDT"})
                                ' A value that is not among the items raises the grid's DataError
                                ' when shown, which dgvInputs_DataError cancels.
                                If xFrm.mThickness IsNot Nothing Then
                                    combo.Value = xFrm.mThickness
                                End If
                            Else
                                Continue For
                            End If
                        Case "Priority?"
                            combo.Items.AddRange({"No", "Low", "Medium", "High"})
                        Case "Box Height"
                            combo.Items.AddRange({"No", "AS1", "AS1-A"})
                        Case "Edge Prep"
                            ' Entries are not trimmed, and Split always returns at least one
                            ' element, so Items(0) below exists even for an empty list.
                            Dim itemCodes As String() = mMachineCenter.ItemCodes.Split(",")
                            combo.Items.AddRange(itemCodes)

                            ' These are exact name matches, unlike the Contains tests used for
                            ' Finished Goods?.
                            If mMachineCenter.MachineCenter = "Rough Mill i" Or mMachineCenter.MachineCenter = "Ultra Sander" Or mMachineCenter.MachineCenter = "High Speed" Then
                                For Each fgItem In mFGItemCode
                                    combo.Items.Add(fgItem.ItemCode)
                                Next
                            End If
                        Case "Knife Cuts/FIL"
                            combo.Items.AddRange({"No", "Panel", "Solid"})
                        Case "Input Type:"
                            combo.Items.AddRange({"No", "Yes", "Panel", "Solid"})
                    End Select

                    If xRow.Cells(0).Value.ToString.Trim <> "Finished Goods?" Then
                        xRow.Cells(1) = combo
                    Else
                        If mMachineCenter.MachineCenter <> "Cut-Off Saw Solid" AndAlso mMachineCenter.MachineCenter <> "Cut-Off Saw Panel" Then
                            xRow.Cells(1) = combo
                        End If
                    End If
                Case Else
            End Select

        Next

        ' Every combo cell ends up with a value, so btnCreate_Click rarely reads an empty choice.
        For Each xRow As DataGridViewRow In dgvInputs.Rows.Cast(Of DataGridViewRow).ToList() ' a copy: under Mono a value set changes the live row list
            If TypeOf xRow.Cells(1) Is DataGridViewComboBoxCell Then
                Dim comboCell As DataGridViewComboBoxCell = DirectCast(xRow.Cells(1), DataGridViewComboBoxCell)

                If comboCell.Value Is Nothing OrElse String.IsNullOrWhiteSpace(comboCell.Value.ToString()) Then
                    comboCell.Value = comboCell.Items(0) ' Default to the first item
                End If
            End If
        Next

    End Sub


    ''' <summary>
    ''' Nothing is validated before the writes to xFrm, so they persist even when a later step exits
    ''' or throws. Any exception, such as a failed parse or Substring on an empty thickness, ends in
    ''' the Catch, which shows the message and leaves the form open.
    ''' </summary>
    Private Sub btnCreate_Click(sender As Object, e As EventArgs) Handles btnCreate.Click
        Try
            ' These start at 0, and a branch that does not set mPCValue leaves it 0, which sends
            ' the PC choice below to its fallbacks.
            Dim mLFValue As Double
            Dim mPCValue As Double
            Dim mBFValue As Double
            Dim mAvgLengthValue As Double
            Dim mThicknessValue As Double
            If dgvInputs.Rows.Count > 0 Then
                For Each xRow As DataGridViewRow In dgvInputs.Rows
                    ' A combo with no value is written as an empty string, not Nothing.
                    If TypeOf xRow.Cells(1) Is DataGridViewComboBoxCell Then
                        Dim combo As DataGridViewComboBoxCell = DirectCast(xRow.Cells(1), DataGridViewComboBoxCell)
                        Dim selectedVal As String = If(combo.Value IsNot Nothing, combo.Value.ToString(), "")

                        Select Case xRow.Cells(0).Value.ToString.Trim
                            Case "Finished Goods?"
                                xFrm.mThickness = selectedVal
                            Case "Priority?"
                                xFrm.mSpecies = selectedVal
                            Case "Box Height"
                                xFrm.mGrade = selectedVal
                            Case "Edge Prep"
                                xFrm.mItemCode = selectedVal
                            Case "Knife Cuts/FIL"
                                xFrm.mPly = selectedVal
                            Case "Input Type:"
                                xFrm.mNumOfFill = selectedVal
                        End Select
                    Else
                        ' A text row with Nothing in either cell is skipped, so that xFrm field
                        ' keeps its previous value. Values are stored trimmed.
                        If xRow.Cells(0).Value Is Nothing OrElse xRow.Cells(1).Value Is Nothing Then Continue For
                        Select Case xRow.Cells(0).Value.ToString.Trim
                            Case "Common Length"
                                xFrm.mAvgLength = xRow.Cells(1).Value.ToString.Trim
                            Case "PCs"
                                xFrm.mPieces = xRow.Cells(1).Value.ToString.Trim
                            Case "LF"
                                xFrm.mLF = xRow.Cells(1).Value.ToString.Trim
                            Case "BDFT"
                                xFrm.mBF = xRow.Cells(1).Value.ToString.Trim
                            Case "Thickness"
                                xFrm.mCap = xRow.Cells(1).Value.ToString.Trim
                            Case "Fill Width"
                                xFrm.mFill = xRow.Cells(1).Value.ToString.Trim
                            Case "Width"
                                xFrm.mWidth = xRow.Cells(1).Value.ToString.Trim
                            Case "Vendor"
                                xFrm.mVendor = xRow.Cells(1).Value.ToString.Trim
                            Case "Work Center"
                                xFrm.mWorkCenter = xRow.Cells(1).Value.ToString.Trim
                            Case "Counted By"
                                xFrm.mCountedBy = xRow.Cells(1).Value.ToString.Trim
                            Case "Finished Goods?"
                                xFrm.mThickness = xRow.Cells(1).Value.ToString.Trim
                            Case "Lengths"
                                xFrm.mLengths = xRow.Cells(1).Value.ToString.Trim
                        End Select
                    End If
                Next
            End If
            ' The five choices map to 1, 1.25, 1.5, 1.75 and 2. Any other text, including the "No"
            ' choice or a typed thickness, must parse as a number; otherwise Double.Parse throws
            ' into the Catch.
            If xFrm.mThickness = "Rough Trim" Then
                mThicknessValue = 1
            ElseIf xFrm.mThickness = "Rough Trim [< 4/4]" Then
                mThicknessValue = 1.25
            ElseIf xFrm.mThickness = "Rough Rip" Then
                mThicknessValue = 1.5
            ElseIf xFrm.mThickness = "Rough Rip [< 8/8]" Then
                mThicknessValue = 1.75
            ElseIf xFrm.mThickness = "SBCDT" Then
                mThicknessValue = 2
            Else
                mThicknessValue = Double.Parse(xFrm.mThickness)
            End If

            Dim mWidthValue As Double
            ' An unparsable or empty width leaves 0, which makes both BF formulas yield 0.
            Double.TryParse(xFrm.mWidth, mWidthValue)

            ' Three formulas: Flooring derives LF from BF; the listed centers derive LF from
            ' pieces and then BF from LF; everything else derives BF from the LF typed in.
            If mMachineCenter.MachineCenter = "Flooring / Lateral Crosscut" Then
                ' LF is BF times 12 divided by width times thickness, rounded down. Example: 100
                ' BF, width 4, thickness 2 gives 100*12/8 = 150 LF. In this branch the BF text is
                ' passed on as the BF value unchanged.
                mLFValue = Math.Floor(CDbl(xFrm.mBF) * 12 / (mWidthValue * mThicknessValue))
                mBFValue = xFrm.mBF
            ElseIf mMachineCenter.MachineCenter = "Cut-Off Saw" Or
                mMachineCenter.MachineCenter = "Double End Trimmer" Or
                mMachineCenter.MachineCenter = "Ultra Sander" Or
                mMachineCenter.MachineCenter = "Rough Mill 1" Or
                mMachineCenter.MachineCenter = "Rough Mill" Or
                mMachineCenter.MachineCenter = "Cut-Off Saw Solid" Or
                mMachineCenter.MachineCenter = "Cut-Off Saw Panel" Or
                mMachineCenter.MachineCenter.Contains("Cut-Off") And chkEdgePrep.Checked = True Or
                mMachineCenter.MachineCenter.Contains("Cut-Off") And chkFIL.Checked = True Or
                mMachineCenter.MachineCenter = "High Speed" And Not xFrm.mAvgLength = "" Or
                mMachineCenter.MachineCenter = "Large Module Line" And Not xFrm.mAvgLength = "" Then
                'LF = (avg length * pcs) * (width * thickness) / 12
                Double.TryParse(xFrm.mPieces, mPCValue)
                ' This branch is reached because And binds tighter than Or. Each "name And
                ' condition" pair is therefore one alternative: any Cut-Off name with either check
                ' box, or High Speed and Large Module Line only when Common Length is not empty.
                Double.TryParse(xFrm.mAvgLength, mAvgLengthValue)

                ' Example: 10 pcs at 7.25 gives 72.5, rounded up to 73 LF. With width 4 and
                ' thickness 1.5, BF = ceiling(73*4*1.5/12) = ceiling(36.5) = 37.
                mLFValue = Math.Ceiling(mPCValue * mAvgLengthValue)
                mBFValue = Math.Ceiling((mLFValue * mWidthValue * mThicknessValue) / 12)
            Else
                Double.TryParse(xFrm.mAvgLength, mAvgLengthValue)
                ' LF must be numeric text or CDbl throws. Example: LF 150, width 4, thickness 1.25
                ' gives 150*4*1.25/12 = 62.5, rounded up to 63 BF. mLFValue stays 0 on this path.
                mBFValue = Math.Ceiling((CDbl(xFrm.mLF) * mWidthValue) * mThicknessValue / 12)
            End If

            Dim mLenValue As Integer

            ' mInput has no grid row. Text that does not parse leaves 0, and the result fills both
            ' UMCost and Lengths of the record below.
            Int32.TryParse(xFrm.mInput, mLenValue)

            Dim chosenUnit As New RenleTro.Velvalin.Core.UnitMaster
            chosenUnit.ProdRun = mProductionRun.ProdRun
            chosenUnit.InboundUnit = 0
            chosenUnit.OutboundUnit = 0
            chosenUnit.UMCost = mLenValue
            chosenUnit.CountedBy = xFrm.mCountedBy
            chosenUnit.UnusedMaterialAmt = 0
            chosenUnit.MaterialUM = mMachineCenter.OutputQuantityUnit
            chosenUnit.ItemCode = ""
            chosenUnit.Lengths = mLenValue
            chosenUnit.OutputProcess = mMachineCenter.MachineCenter
            chosenUnit.Vendor = ""
            chosenUnit.PO_Nbr = ""
            chosenUnit.TimeStamp = Date.Now

            Dim mVelvalinLabel As New VelvalinLabel

            'Create new record
            If mMachineCenter.MachineCenter = "Rough Mill i" Or
               mMachineCenter.MachineCenter = "Ultra Sander" Or
               mMachineCenter.MachineCenter = "High Speed" Or
               chkFG.Checked Then

                ' Example: CurrentLabelNum 1234 gives "0001234" here and "00001234" for Out
                ' labels, so the direction also sets the label-number width.
                mVelvalinLabel.Direction = "In"
                mVelvalinLabel.LabelNum = xFrm.CurrentLabelNum.ToString("D7")
            Else
                mVelvalinLabel.Direction = "Out"
                mVelvalinLabel.LabelNum = xFrm.CurrentLabelNum.ToString("D8")
            End If
            mVelvalinLabel.MachineCenter = mMachineCenter.MachineCenter
            mVelvalinLabel.MachineID = App.Configuration.MachineID
            mVelvalinLabel.Type = cbType.Text
            ' When the LF row has text, the computed LF replaces it only for Cut-Off, High Speed
            ' and Large Module Line, and only when non-zero. When the row is blank the computed LF
            ' is used, which is 0 on the BF-from-LF path.
            If Not String.IsNullOrWhiteSpace(xFrm.mLF) Then
                If (mMachineCenter.MachineCenter.Contains("Cut-Off") And mLFValue <> 0) Or
                   (mMachineCenter.MachineCenter = "High Speed" And mLFValue <> 0) Or
                   (mMachineCenter.MachineCenter = "Large Module Line" And mLFValue <> 0) Then
                    mVelvalinLabel.LF = mLFValue.ToString
                Else
                    mVelvalinLabel.LF = xFrm.mLF
                End If
            Else
                mVelvalinLabel.LF = mLFValue.ToString
            End If
            If Not String.IsNullOrWhiteSpace(xFrm.mPly) Then
                ' The Knife Cuts/FIL choice gets a trailing underscore, so "Panel" prints as
                ' "Panel_".
                mVelvalinLabel.Ply = xFrm.mPly & "_"
            End If
            mVelvalinLabel.Cap = xFrm.mCap
            mVelvalinLabel.Fill = xFrm.mFill
            mVelvalinLabel.NumOfFill = xFrm.mNumOfFill
            mVelvalinLabel.BF = mBFValue.ToString

            ' mPCValue is non-zero only on the pieces formula path. Otherwise the typed pieces are
            ' used for the listed centers, and PC is empty for all others.
            If mPCValue > 0 Then
                mVelvalinLabel.PC = mPCValue.ToString
            ElseIf mVelvalinLabel.MachineCenter.Contains("Cut-Off") Or mVelvalinLabel.MachineCenter = "Rough Mill i" Or mMachineCenter.MachineCenter = "Ultra Sander" Or mMachineCenter.MachineCenter = "High Speed" Then
                mVelvalinLabel.PC = xFrm.mPieces
            Else
                mVelvalinLabel.PC = ""
            End If
            mVelvalinLabel.Width = xFrm.mWidth.Replace(" ", "")
            mVelvalinLabel.Grade = xFrm.mGrade.Replace(" ", "")
            mVelvalinLabel.Thickness = xFrm.mThickness.Replace(" ", "")
            mVelvalinLabel.Species = xFrm.mSpecies.Replace(" ", "")
            mVelvalinLabel.Lengths = xFrm.mLengths.Replace(" ", "")
            mVelvalinLabel.Vendor = xFrm.mVendor.Replace(" ", "")
            mVelvalinLabel.WorkCenter = xFrm.mWorkCenter.Replace(" ", "")
            mVelvalinLabel.CountedBy = xFrm.mCountedBy.Replace(" ", "")
            mVelvalinLabel.DateField = Date.Now.ToString("yyyyMMdd")
            ' Example: thickness "4/4" and width "3 1/2" give "4/4X31/2".
            mVelvalinLabel.ProductSize = xFrm.mThickness.Replace(" ", "") & "X" & xFrm.mWidth.Replace(" ", "")
            mVelvalinLabel.FGDetails = FrmFGOutboundDetails.FGData

            ' Pieces are checked before LF, each by exact Double equality against the label text.
            ' Example: details of 40 and 60 pieces pass only when PC is "100". On a mismatch the
            ' message shows and the form stays open.
            If FrmFGOutboundDetails.FGData IsNot Nothing AndAlso FrmFGOutboundDetails.FGData.Count > 0 Then
                Dim totalLFAmt As Double = 0
                Dim totalPCs As Double = 0
                For Each FG In FrmFGOutboundDetails.FGData
                    totalLFAmt += FG.LF
                    totalPCs += FG.Pieces
                Next

                If totalPCs <> CDbl(mVelvalinLabel.PC) Then
                    BigMessageBox.Show($"Error: LF & pcs total did not add up to original LF, pcs total: {mVelvalinLabel.PC}")
                    Exit Sub
                ElseIf totalLFAmt <> CDbl(mVelvalinLabel.LF) Then
                    BigMessageBox.Show($"Error: LF total did not add up to original LF, LF total: {mVelvalinLabel.LF}")
                    Exit Sub
                End If
            End If


            ' Treats a "No" Edge Prep choice the same as no item code for every rule below, and
            ' the cleared value is kept on xFrm.
            If xFrm.mItemCode = "No" Then
                xFrm.mItemCode = ""
            End If

            ' With FG checked or isSameAsPro, a non-empty item code is used as chosen, and only
            ' the suffix steps after this block still apply.
            If (xFrm.mItemCode <> "" And chkFG.Checked = True) Or
                (xFrm.mItemCode <> "" And isSameAsPro = True) Then
                mVelvalinLabel.ItemCode = xFrm.mItemCode
            ElseIf mMachineCenter.MachineCenter = "Cut-Off Saw Solid" Or
                mMachineCenter.MachineCenter = "Cut-Off Saw Panel" Then
                ' Example: species "S", item code "E", thickness "4/4", width "3" padded to "3000"
                ' and lengths "8" give "SE4/430008". A width longer than four characters is kept
                ' whole.
                mVelvalinLabel.ItemCode = xFrm.mSpecies & xFrm.mItemCode & xFrm.mThickness.Replace(" ", "") &
                    "" & xFrm.mWidth.Replace(" ", "").PadRight(4, "0") & xFrm.mLengths.Replace(" ", "")
            Else
                ' Each layout below takes only the first character of the thickness text, so an
                ' empty thickness throws into the Catch. Example for High Speed: species "S",
                ' thickness "Rough Trim", grade "G", item code "E", width "3" give "SRGE_3000X_".
                If mMachineCenter.WidthRequired Then
                    If mMachineCenter.MachineCenter = "High Speed" Then
                        mVelvalinLabel.ItemCode = xFrm.mSpecies & xFrm.mThickness.Replace(" ", "").Substring(0, 1) &
                            xFrm.mGrade.Replace(" ", "") & xFrm.mItemCode.Replace(" ", "") & "_" &
                            xFrm.mWidth.Replace(" ", "").Replace("\", "").PadRight(4, "0") & "X_"
                    Else
                        ' For Cut-Off names the chosen item code is dropped, both from the label
                        ' and from xFrm.mItemCode for the next output.
                        If xFrm.mItemCode = "" Or
                        (xFrm.mItemCode <> "" And (mMachineCenter.MachineCenter.Contains("Cut-Off"))) Then
                            xFrm.mItemCode = ""
                        End If
                        ' Example: species "S", thickness "Rough Rip", grade "G", width "2.5" give
                        ' "SFIL_RG_2.50".
                        If xFrm.mItemCode = "" And mMachineCenter.MachineCenter.Contains("Cut-Off") And chkFIL.Checked = True Then
                            mVelvalinLabel.ItemCode = xFrm.mSpecies & "FIL_" & xFrm.mThickness.Replace(" ", "").Substring(0, 1) &
                            xFrm.mGrade.Replace(" ", "") & xFrm.mItemCode.Replace(" ", "") & "_" &
                            xFrm.mWidth.Replace(" ", "").Replace("\", "").PadRight(4, "0")
                        Else
                            mVelvalinLabel.ItemCode = xFrm.mSpecies & xFrm.mThickness.Replace(" ", "").Substring(0, 1) &
                            xFrm.mGrade.Replace(" ", "") & xFrm.mItemCode.Replace(" ", "") & "_" &
                            xFrm.mWidth.Replace(" ", "").Replace("\", "").PadRight(4, "0")
                        End If
                    End If
                Else
                    ' Same dropping of the item code for Cut-Off names as in the width path.
                    If xFrm.mItemCode = "" Or
                        (xFrm.mItemCode <> "" And (mMachineCenter.MachineCenter.Contains("Cut-Off"))) Then
                        xFrm.mItemCode = ""
                    End If

                    If mMachineCenter.MachineCenter = "High Speed" Then
                        ' An "LML" choice is kept out of the middle here because the High Speed
                        ' step further down appends "LML" at the end.
                        If xFrm.mItemCode = "LML" Then
                            mVelvalinLabel.ItemCode = xFrm.mSpecies & xFrm.mThickness.Replace(" ", "").Substring(0, 1) &
                            xFrm.mWidth.Replace(" ", "").Replace("\", "").PadRight(4, "0")
                        Else
                            mVelvalinLabel.ItemCode = xFrm.mSpecies & xFrm.mThickness.Replace(" ", "").Substring(0, 1) &
                            xFrm.mItemCode & xFrm.mWidth.Replace(" ", "").Replace("\", "").PadRight(4, "0")
                        End If
                    Else
                        mVelvalinLabel.ItemCode = xFrm.mSpecies & xFrm.mThickness.Replace(" ", "").Substring(0, 1) &
                    xFrm.mItemCode & xFrm.mWidth.Replace(" ", "").Replace("\", "").PadRight(4, "0")
                    End If


                End If
                ' This suffix step runs only on this default path. Cut-Off Saw and Flooring always
                ' end in "NO_LEN", as do lengths containing *RL in any letter case. Other
                ' non-blank lengths are appended as typed, spaces included.
                If mMachineCenter.MachineCenter = "Cut-Off Saw" Or
                    mMachineCenter.MachineCenter = "Flooring / Lateral Crosscut" Then
                    mVelvalinLabel.ItemCode = mVelvalinLabel.ItemCode & "NO_LEN"
                ElseIf xFrm.mLengths.ToLower.Contains("*rl") Or xFrm.mLengths.Contains("*RL") Then
                    mVelvalinLabel.ItemCode = mVelvalinLabel.ItemCode & "NO_LEN"
                ElseIf Not String.IsNullOrWhiteSpace(xFrm.mLengths.Replace(" ", "")) And mMachineCenter.MachineCenter <> "Cut-Off Saw" Then
                    mVelvalinLabel.ItemCode = mVelvalinLabel.ItemCode & xFrm.mLengths
                End If

            End If

            ' Suffixes follow a fixed order on every path: _RI, then _EP unless already present,
            ' then LML. Example: base "X" at Rough Mill i with Edge Prep checked gives "X_RI_EP".
            If mMachineCenter.MachineCenter = "Rough Mill i" Then
                mVelvalinLabel.ItemCode = mVelvalinLabel.ItemCode & "_RI"
            End If
            If chkEdgePrep.Checked = True And mVelvalinLabel.ItemCode.Contains("_EP") = False Then
                mVelvalinLabel.ItemCode = mVelvalinLabel.ItemCode & "_EP"
            End If

            ' Both branches append the same text, because the first runs only when the item code
            ' is "LML". Every High Speed item code therefore ends in "LML".
            If mMachineCenter.MachineCenter = "High Speed" Then
                If xFrm.mItemCode = "LML" Then
                    mVelvalinLabel.ItemCode = mVelvalinLabel.ItemCode & xFrm.mItemCode
                Else
                    mVelvalinLabel.ItemCode = mVelvalinLabel.ItemCode & "LML"
                End If
            End If

            ' Only the exact units "PCs", "pcs" and "BF" lead anywhere. With any other unit
            ' nothing is added and the form stays open. The pieces check compares the material
            ' left with the LF text and is skipped for Cut-Off names.
            If mMachineCenter.OutputQuantityUnit = "PCs" Or mMachineCenter.OutputQuantityUnit = "pcs" Then
                If xFrm.MaterialAmtLeft < mVelvalinLabel.LF And mMachineCenter.MachineCenter.Contains("Cut-Off") = False Then
                    BigMessageBox.Show("Not enough material left. There is only " & xFrm.MaterialAmtLeft.ToString & " " & mMachineCenter.InputQuantityUnit & " left: " & mVelvalinLabel.LF & " LF",
                                       "Invalid Data", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    AppLogger.LogMsg(LogLevel.Warning, "Not enough material left. There is only " & xFrm.MaterialAmtLeft.ToString & " " & mMachineCenter.InputQuantityUnit & " left: " & mVelvalinLabel.LF & " LF")
                    Exit Sub
                Else
                    ' The tile caption joins the amount and unit, such as "73 PCs". The form
                    ' closes only after the tile is added.
                    xFrm.AddOutboundTile(mVelvalinLabel.LF & " " & mMachineCenter.OutputQuantityUnit, mVelvalinLabel, False)
                    Close()
                End If
            ElseIf mMachineCenter.OutputQuantityUnit = "BF" Then
                ' The BF check applies to every machine center, unlike the pieces check above.
                If xFrm.MaterialAmtLeft < mVelvalinLabel.BF Then
                    BigMessageBox.Show("Not enough material left. There is only " & xFrm.MaterialAmtLeft.ToString & " " & mMachineCenter.InputQuantityUnit & " left: " & mVelvalinLabel.BF & " BF",
                                       "Invalid Data", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)
                    AppLogger.LogMsg(LogLevel.Warning, "Not enough material left. There is only " & xFrm.MaterialAmtLeft.ToString & " " & mMachineCenter.InputQuantityUnit & " left: " & mVelvalinLabel.BF & " BF")
                    Exit Sub
                Else
                    xFrm.AddOutboundTile(mVelvalinLabel.BF & " " & mMachineCenter.OutputQuantityUnit, mVelvalinLabel, False)
                    Close()
                End If
            End If

        Catch ex As Exception
            ' Shows any failure from the whole method, after xFrm fields may already have been
            ' updated.
            BigMessageBox.Show($"Error: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Strips spaces from a cell's value as editing starts. Any exception here is ignored.
    ''' </summary>
    Private Sub dgvInputs_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles dgvInputs.CellBeginEdit
        Try
            Dim cell = dgvInputs.Rows(e.RowIndex).Cells(e.ColumnIndex)
            If cell.Value IsNot Nothing Then
                cell.Value = cell.Value.ToString.Replace(" ", "")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' An emptied cell in any row becomes "No", numeric rows such as LF and PCs included.
    ''' </summary>
    Private Sub dgvInputs_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgvInputs.CellEndEdit
        Try
            ' Guards against the grid being gone while an edit ends.
            If dgvInputs Is Nothing Then Return
            If e.RowIndex >= 0 AndAlso e.ColumnIndex >= 0 Then
                Dim cell = dgvInputs.Rows(e.RowIndex).Cells(e.ColumnIndex)
                If cell IsNot Nothing Then
                    If cell.Value Is Nothing OrElse String.IsNullOrWhiteSpace(cell.Value.ToString()) Then
                        cell.Value = "No"
                    End If
                End If
            End If
        Catch ex As Exception
            'Unhandled error in DataGridView
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling every data error keeps the grid from raising its default error dialog, for
    ''' example for a combo value that is not among its items.
    ''' </summary>
    Private Sub dgvInputs_DataError(sender As Object, e As DataGridViewDataErrorEventArgs) Handles dgvInputs.DataError
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Rebuilds only the Edge Prep cell and then stops scanning. Checking adds the FG item codes
    ''' after the machine center's own codes, while unchecking keeps only the latter. Either way the
    ''' previous choice is lost and the first item is selected.
    ''' </summary>
    Private Sub chkFG_CheckedChanged(sender As Object, e As EventArgs) Handles chkFG.CheckedChanged
        If chkFG.Checked = True Then
            btnEditFGData.Visible = True
            ' Setting Checked raises the other boxes' CheckedChanged handlers, which change
            ' Enabled on their partner, so the order of these four lines decides which box ends up
            ' enabled.
            chkEdgePrep.Checked = False
            chkEdgePrep.Enabled = False
            chkFIL.Checked = False
            chkFIL.Enabled = False

            For Each xRow As DataGridViewRow In dgvInputs.Rows
                Select Case xRow.Cells(0).Value.ToString.Trim
                    Case "Edge Prep"
                        Dim combo As DataGridViewComboBoxCell
                        combo = New DataGridViewComboBoxCell
                        Dim itemCodes As String() = mMachineCenter.ItemCodes.Split(",")
                        combo.Items.AddRange(itemCodes)

                        For Each fgItem In mFGItemCode
                            combo.Items.Add(fgItem.ItemCode)
                        Next

                        xRow.Cells(1) = combo

                        ' A freshly created cell has no value, so the block below selects the
                        ' first item.
                        Dim dgvCombo As DataGridViewComboBoxCell = DirectCast(xRow.Cells(1), DataGridViewComboBoxCell)

                        ' Set default value if it's empty or null
                        If dgvCombo.Value Is Nothing OrElse String.IsNullOrWhiteSpace(dgvCombo.Value.ToString()) Then
                            dgvCombo.Value = dgvCombo.Items(0) ' Default to the first item
                        End If
                        Exit For
                End Select
            Next
        Else
            btnEditFGData.Visible = False
            chkEdgePrep.Enabled = True
            chkFIL.Enabled = True
            For Each xRow As DataGridViewRow In dgvInputs.Rows
                Select Case xRow.Cells(0).Value.ToString.Trim
                    Case "Edge Prep"
                        Dim combo As DataGridViewComboBoxCell
                        combo = New DataGridViewComboBoxCell
                        Dim itemCodes As String() = mMachineCenter.ItemCodes.Split(",")
                        combo.Items.AddRange(itemCodes)
                        xRow.Cells(1) = combo

                        Dim dgvCombo As DataGridViewComboBoxCell = DirectCast(xRow.Cells(1), DataGridViewComboBoxCell)

                        ' Set default value if it's empty or null
                        If dgvCombo.Value Is Nothing OrElse String.IsNullOrWhiteSpace(dgvCombo.Value.ToString()) Then
                            dgvCombo.Value = dgvCombo.Items(0) ' Default to the first item
                        End If
                        Exit For
                End Select
            Next
        End If
    End Sub

    ''' <summary>
    ''' Passes the machine center text to the details dialog. On OK, it sums the shared FGData into
    ''' the LF and PCs rows so they match the totals that btnCreate_Click later compares. Example:
    ''' details of 120 LF/10 pcs and 80 LF/6 pcs set LF to 200 and PCs to 16. Rows whose value is
    ''' Nothing are not updated.
    ''' </summary>
    Private Sub btnEditFGData_Click(sender As Object, e As EventArgs) Handles btnEditFGData.Click
        Using frmEditFG As New FrmFGOutboundDetails(lblMachineCenter.Text)
            If frmEditFG.ShowDialog = DialogResult.OK Then
                Dim totalLFAmt As Double = 0
                Dim totalPCs As Double = 0
                For Each FG In FrmFGOutboundDetails.FGData
                    totalLFAmt += FG.LF
                    totalPCs += FG.Pieces
                Next

                For Each xRow As DataGridViewRow In dgvInputs.Rows.Cast(Of DataGridViewRow).ToList()
                    If xRow.Cells(0).Value IsNot Nothing AndAlso xRow.Cells(1).Value IsNot Nothing Then
                        Select Case xRow.Cells(0).Value.ToString.Trim
                            Case "PCs"
                                xRow.Cells(1).Value = totalPCs
                            Case "LF"
                                xRow.Cells(1).Value = totalLFAmt
                        End Select
                    End If
                Next
            End If

        End Using

    End Sub

    ''' <summary>
    ''' Edge Prep and FIL exclude each other. Checking one clears and disables the other, and
    ''' unchecking re-enables it.
    ''' </summary>
    Private Sub chkEdgePrep_CheckedChanged(sender As Object, e As EventArgs) Handles chkEdgePrep.CheckedChanged
        If chkEdgePrep.Checked = True Then
            chkFIL.Checked = False
            chkFIL.Enabled = False
        Else
            chkFIL.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Mirror of chkEdgePrep_CheckedChanged, so each box's handler fires when the other sets its
    ''' Checked.
    ''' </summary>
    Private Sub chkFIL_CheckedChanged(sender As Object, e As EventArgs) Handles chkFIL.CheckedChanged
        If chkFIL.Checked = True Then
            chkEdgePrep.Checked = False
            chkEdgePrep.Enabled = False
        Else
            chkEdgePrep.Enabled = True
        End If
    End Sub
End Class
