''' <summary>
''' Exports one row per ticket usage unit for the company's free-time management models. Run loads
''' the export line's column definitions, may write a head line, gets every management model, and
''' walks each model's contract price groups, each group's tickets, and each unit from the ticket's
''' minimum to its maximum. For each unit it fills every column from the current model, price group,
''' ticket and unit, then InsertInTmp turns the columns into one INSERT into the Tmp work table.
''' Each step is chained through Result, and any failure jumps to EndRun, which traces the error
''' message. The five Is...Allowed functions all return False.
''' </summary>
Friend Class GWTFreeTimeTickets
    Implements GWTInterface
    Function Run(ByRef TableExp As GTableExp) As Boolean Implements GWTInterface.Run
        Dim Line As New GLine
        Dim CardComponent As GBCard.GCardComponent = Nothing
        Dim ManagementModel As GFreeTime.GManagementModel
        Dim Unit, UnitMin, UnitMax As Short
        Dim ColExp As GColExp
        Dim ContractPriceGroup As GFreeTime.GContractPriceGroup
        Dim ManagementModels As New Collection
        Dim PriceGroup As New GData.GPriceGroup
        Dim Ticket As New GData.GTicket
        Dim TicketEnum As Boolean
        Dim Result As Boolean
        Dim i As Integer
        Dim UnitExp As String

        TableExp.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMStartWork))

        UpgradeSupport.GCardGCGlobal_definst.GC.Allow(GGlobal.GGEXPI.Company.Code)

        Result = Line.Find(TableExp.CompanyCode, TableExp.Line_Code)
        If Result Then
            Result = Line.GetAllColExp
            ' An empty column list ends the run early, with no work table and no rows; the result
            ' is whatever GetAllColExp returned.
            If Line.ColExpList.Count = 0 Then GoTo EndRun
        End If

        ' The head line is written only when the running export does not group tables and
        ' HeadLineType is nonzero.
        If Result And Not GGlobal.MExport.RunningExport.GroupTableExp.Value And TableExp.HeadLineType Then
            Result = GGlobal.MTableExp.WriteHeadLine(TableExp.HeadLineType, Line)
        End If

        If Result Then
            CardComponent = UpgradeSupport.GCardGCGlobal_definst.GC.GetCardComponent(GData.GDeclaration.ECardType.ECTIDFreeTimeManagementModel)
            ' A missing card component is turned into a plain failure, so the call on the next
            ' line never runs on Nothing.
            Result = Not CardComponent Is Nothing
        End If

        ' ManagementModels is filled by this call and drives the whole insertion loop below.
        If Result Then Result = CardComponent.GetAllManagementModel(GGlobal.GGEXPI.Company.Code.Value, GData.GDeclaration.ECardType.ECTIDFreeTimeManagementModel, ManagementModels)


        If Result Then
            TableExp.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMCreatingWorkTable))
            Result = GGlobal.MLine.CreateTmpTable(Line)
        End If

        ' If any setup step failed, nothing is inserted, and the work table may not exist.
        If Not Result Then GoTo EndRun

        TableExp.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMInsertingData))

        For Each ManagementModel In ManagementModels
            For Each ContractPriceGroup In ManagementModel.ContractPriceGroups
                ' The same PriceGroup object is refilled for each contract price group. A price
                ' group that cannot be found stops the whole run, not just this group.
                Result = UpgradeSupport.GDataGDGlobal_definst.GD.FindPriceGroup(GGlobal.GGEXPI.Company.Code, ContractPriceGroup.PriceGroup_Code, PriceGroup)
                If Not Result Then GoTo EndRun
                ' FindFirstTicket and FindNextTicket load each ticket into the same Ticket object
                ' and return False when no ticket is left.
                TicketEnum = PriceGroup.FindFirstTicket(Ticket)
                Do While TicketEnum
                    UnitMin = Ticket.MinUnit
                    UnitMax = Ticket.MaxUnit

                    ' One row is inserted per unit. A ticket with MinUnit 1 and MaxUnit 3 gives
                    ' three rows. If MinUnit is above MaxUnit, the ticket gives no rows.
                    For Unit = UnitMin To UnitMax
                        ' The unit is padded to two digits: 5 becomes "05" and 12 stays "12".
                        UnitExp = Unit.ToString("00")
                        ' The same column objects are reused for every row. Each matching case
                        ' overwrites Val, and InsertInTmp later replaces the fixed and separator
                        ' columns with their defaults.
                        For Each ColExp In Line.ColExpList
                            Select Case ColExp.RefInfo_Code
                                Case GDeclaration.ERefInfoCode.ERIPriceGroupCode
                                    ColExp.Val.Value = PriceGroup.Code.Value
                                Case GDeclaration.ERefInfoCode.ERI_Ticket_ShortCode
                                    ColExp.Val.Value = Ticket.Code.Value
                                Case GDeclaration.ERefInfoCode.ERI_Ticket_FullCode
                                    ' FullCode always uses the unpadded MinUnit, so it is the same
                                    ' for every unit of a ticket. UsageCode uses the padded
                                    ' current unit. For code "T" with MinUnit 1 at unit 3,
                                    ' FullCode is "T1" and UsageCode is "T03".
                                    ColExp.Val.Value = Ticket.Code.Value & Ticket.MinUnit
                                Case GDeclaration.ERefInfoCode.ERI_Ticket_MinUnit
                                    ColExp.Val.Value = Ticket.MinUnit
                                Case GDeclaration.ERefInfoCode.ERI_Ticket_MaxUnit
                                    ColExp.Val.Value = Ticket.MaxUnit
                                Case GDeclaration.ERefInfoCode.ERI_Ticket_Usage
                                    ColExp.Val.Value = UnitExp
                                Case GDeclaration.ERefInfoCode.ERI_Ticket_UsageCode
                                    ColExp.Val.Value = Ticket.Code.Value & UnitExp
                                Case GDeclaration.ERefInfoCode.ERI_Contract_Code
                                    ColExp.Val.Value = ManagementModel.Code.Value
                                Case GDeclaration.ERefInfoCode.ERI_Contract_Label
                                    ColExp.Val.Value = ManagementModel.Label.Value
                                Case GDeclaration.ERefInfoCode.ERI_Ticket_Label
                                    ColExp.Val.Value = Ticket.Label.Value

                                Case GDeclaration.ERefInfoCode.ERI_Ticket_SD_CustomerType
                                    ' These two lookups write straight into the column value and
                                    ' can fail, which aborts the run at the check below.
                                    Result = GGlobal.GetSDCustomerType(Ticket.Code.Value, Unit, ColExp.Val)

                                Case GDeclaration.ERefInfoCode.ERI_Ticket_SD_Validity
                                    Result = GGlobal.GetSDValidity(Ticket.Code.Value, Unit, ColExp.Val)

                                Case GDeclaration.ERefInfoCode.ERIFixedText, GDeclaration.ERefInfoCode.ERIFixedNumber, _
                                    GDeclaration.ERefInfoCode.ERIFixedDate, GDeclaration.ERefInfoCode.ERISeparator
                                    ' On ne met rien
                                Case Else
                                    ' Any reference info not handled above is reported as an
                                    ' invalid field, and the run stops.
                                    GGlobal.GGEXPI.Error.InitWithString(GGlobal.MMsg.GetGlobalErrMessage(GDeclaration.ERunGlobalErrMsg.ERGEMFieldNotValid, True), GBasic.GDeclaration.EErrorLevel.EEErrorNoTrace, "GWTFreeTimeTickets", "Run", GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDRefInfo, ColExp.RefInfo_Code))
                                    Result = False
                            End Select
                            If Not Result Then GoTo EndRun
                        Next ColExp

                        ' The row is written as soon as all its columns are filled, one INSERT per
                        ' unit.
                        Result = InsertInTmp(Line)
                        If Not Result Then GoTo EndRun

                        i = i + 1
                        ' The status display is refreshed only every tenth insertion.
                        If i Mod 10 = 0 Then frmWorking.DefInstance.DisplayStatus(i & " " & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMInsertions))

                    Next Unit
                    TicketEnum = PriceGroup.FindNextTicket(Ticket)
                Loop
            Next ContractPriceGroup
        Next ManagementModel
        TableExp.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMInsertingData) & ": " & i & " " & GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMInsertions))

        ' Line.Run is called only when at least one row was inserted. With no rows, Result keeps
        ' the value from the last step.
        If i > 0 Then Result = Line.Run

EndRun:
        If Not Result Then
            ' The error level is set before the stored message is traced.
            GGlobal.GGEXPI.Error.Level = GBasic.GDeclaration.EErrorLevel.EEErrorNoTrace
            TableExp.Trace(GGlobal.ErrMessage)
        End If
        TableExp.Trace(GGlobal.MMessage.FindMessage(GDeclaration.EGGEXPDomain.EGGEXPDTrace, GDeclaration.ETraceMessage.ETMEndWork))
        Return Result
    End Function

    Function IsOperationAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean Implements GWTInterface.IsOperationAllowed
        Return False
    End Function

    Function IsLateFunctionAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean Implements GWTInterface.IsLateFunctionAllowed
        Return False
    End Function

    Function IsEarlyFunctionAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean Implements GWTInterface.IsEarlyFunctionAllowed
        Return False
    End Function

    Function IsBalancingAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean Implements GWTInterface.IsBalancingAllowed
        Return False
    End Function

    Function IsLimitAllowed(ByRef TypeExp As GDeclaration.EExportType) As Boolean Implements GWTInterface.IsLimitAllowed
        Return False
    End Function

    ''' <summary>
    ''' Builds a positional INSERT into Tmp with one value per column, in ColExpList order, and
    ''' returns False if a column fails to translate or the query fails.
    ''' </summary>
    Private Function InsertInTmp(ByRef Line As GLine) As Boolean
        Dim ColExp As GColExp
        Dim InsertSQL As String
        Dim Ok As Boolean
        Dim GBString As New GBasic.GBString
        Dim GBDate As New GBasic.GBDate
        Dim GBBoolean As New GBasic.GBBoolean
        Dim i As Short
        InsertSQL = "INSERT INTO Tmp VALUES ("

        For i = 1 To Line.ColExpList.Count
            ColExp = Line.ColExpList.Item(i)

            If i > 1 Then InsertSQL = InsertSQL & ","

            Ok = True

            ' Columns whose reference info is not a database value get SetNoDBVal before they are
            ' formatted.
            If Not GGlobal.MRefInfo.IsDBRefInfo(Line.ColExpList.Item(i).RefInfo_Code) Then ColExp.SetNoDBVal()

            ' Empty values, and every fixed reference info, take the column's default value. This
            ' is how fixed text, number, date and separator columns get their content.
            If ColExp.Val.Value = "" Or GGlobal.MRefInfo.IsFixedRefInfo(ColExp.RefInfo_Code) Then
                ColExp.Val.Value = ColExp.DefaultValue
            End If

            ' The minus early function negates only numeric columns whose text parses as a number.
            ' For example, "12.5" becomes -12.5, while non-numeric text is left as it is.
            If ColExp.RefInfo.IsNumeric Then
                Select Case ColExp.EarlyFunction
                    Case GDeclaration.EEarlyFunction.EEFMinus
                        If IsNumeric(ColExp.Val.Value) Then
                            ColExp.Val.Value = -CDbl(ColExp.Val.Value)
                        End If
                End Select
            End If

            ' Translation is skipped for columns with the sign late function. Any other column
            ' whose Translate fails stops the loop, and the query is not executed.
            If ColExp.LateFunction <> GDeclaration.ELateFunction.ELFSign Then
                Ok = ColExp.Translate
            End If

            If Ok Then
                ' Each value is converted to SQL by its data type. Sign columns are formatted like
                ' numbers.
                Select Case Line.ColExpList.Item(i).RefInfo.DataType
                    Case GBasic.GDeclaration.EDataType.EDTAlpha
                        GBString = New GBasic.GBString
                        GBString.Value = Line.ColExpList.Item(i).Val.Value
                        InsertSQL = InsertSQL & GGlobal.VBToSQLWithPipe(GBString)
                    Case GBasic.GDeclaration.EDataType.EDTNumeric, GBasic.GDeclaration.EDataType.EDTSign
                        InsertSQL = InsertSQL & GGlobal.DblVBToSQL(Line.ColExpList.Item(i).Val.Value)
                    Case GBasic.GDeclaration.EDataType.EDTDate
                        GBDate = New GBasic.GBDate
                        ' Text that is not a valid date is sent as a null date rather than failing
                        ' the row.
                        If IsDate(Line.ColExpList.Item(i).Val.Value) Then
                            GBDate.Value = Line.ColExpList.Item(i).Val.Value
                        Else
                            GBDate.SetDateNull()
                        End If
                        InsertSQL = InsertSQL & GBDate.DateTimeVBtoSQL(GGlobal.WMDB.BaseType)
                    Case GBasic.GDeclaration.EDataType.EDTBoolean
                        GBBoolean = New GBasic.GBBoolean
                        GBBoolean.Value = Line.ColExpList.Item(i).Val.Value
                        InsertSQL = InsertSQL & GBBoolean.VBtoSQL(GGlobal.WMDB.BaseType)
                End Select
            End If
            If Not Ok Then Exit For

        Next i

        ' The statement is closed and executed only when every column was converted.
        If Ok Then
            InsertSQL = InsertSQL & ")"
            Ok = GGlobal.WMDB.ExecuteQuery(InsertSQL)
        End If

        Return Ok
    End Function
End Class
