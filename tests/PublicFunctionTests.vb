Imports System.Globalization

''' <summary>
''' Checks module-level helpers inside a started main window, because they read the database and the
''' loaded settings. The helpers cover the grouped statistics from MPreportValue, type names and
''' unit conversion of stored values, and which slots SlotComboBox offers.
''' </summary>
Public Class PublicFunctionTests

    <Fact>
    Public Sub MPreportValue_SplitsAboveWithinAndBelowTheTarget_AndEmptyGroupsParse()
        WithMainForm(Sub(frm)
                         For Each v As String In {"50", "100", "180", "200", "240"}
                             ' Five BG readings with target 180 and low 70: one below, two within
                             ' (180 itself counts as within) and two above.
                             AddReading("2026/11/02", "08:00", 1, v, 1)
                         Next
                         ' Twenty outputs in four groups of five: count, mean, max, min and sample
                         ' standard deviation. The groups are all readings, above, within and
                         ' below. For all readings, the mean is 770/5 = 154 and the deviation is
                         ' sqrt(23920/4) ≈ 77.3. For the two above, the values are 200 and 240, so
                         ' the deviation is sqrt(800/1) ≈ 28.3.
                         Dim s(19) As String
                         MPreportValue(findData_MResult(" where UserNo = 1"), 180, 70, s(0), s(1), s(2), s(3), s(4), s(5), s(6), s(7), s(8), s(9),
                                       s(10), s(11), s(12), s(13), s(14), s(15), s(16), s(17), s(18), s(19))
                         Assert.Equal({"5", "154.0", "240", "50", "77.3", "2", "220.0", "240", "200", "28.3",
                                       "2", "140.0", "180", "100", "56.6", "1", "50.0", "50", "50", "0.0"}, s)

                         ' A Nothing table yields zeros in every output, each parseable with the
                         ' invariant culture.
                         MPreportValue(Nothing, 180, 70, s(0), s(1), s(2), s(3), s(4), s(5), s(6), s(7), s(8), s(9),
                                       s(10), s(11), s(12), s(13), s(14), s(15), s(16), s(17), s(18), s(19))
                         Assert.All(s, Sub(v) Assert.Equal(0.0F, Single.Parse(v, CultureInfo.InvariantCulture)))
                         ' A zero denominator gives "0.0%" rather than failing.
                         Assert.Equal("0.0%", PercentValue(0, 0))
                     End Sub)
    End Sub

    <Fact>
    Public Sub StoredTypesAndValues_ShowUnderTheirNames_InTheUsersUnit()
        WithMainForm(Sub(frm)
                         ' Cholesterol is stored under the BG type with the subtype from
                         ' DB_MP_Convert2_DLL, yet it is still named as cholesterol.
                         Assert.Equal(Msg("MP_CHOL"), getParasTypeName(DB_PParas_Type_Enum.BG, DB_MP_Convert2_DLL(UseMPType.CHOL)))
                         Assert.Equal(Msg("MP_BP"), getParasTypeName(DB_PParas_Type_Enum.BP, 0))
                         ' TG has no subtype mapping and gives -1.
                         Assert.Equal(-1, DB_MP_Convert2_DLL(UseMPType.TG))

                         My.Settings.CHOLUnit = CHOLUnit.mmol_L
                         Try
                             ' In mmol/L, 77.34 is shown as "2". A value with subtype 7, by
                             ' contrast, is shown unchanged as "42".
                             Assert.Equal("2", MP_Value("1", DB_MP_Convert2_DLL(UseMPType.CHOL).ToString, "77.34", DB_PParas_Type_Enum.BG))
                             Assert.Equal("5.2", getUserProfile_TargetRange(UseMPType.CHOL, True))
                             Assert.Equal("mmol/L", getUserSetting_Unit_Name(UseMPType.CHOL))
                             Assert.Equal("42", MP_Value("1", "7", "42", DB_PParas_Type_Enum.BG))
                         Finally
                             My.Settings.CHOLUnit = CHOLUnit.mg_dL
                         End Try
                         ' Back in mg/dL, the same stored value is shown with one decimal, as
                         ' 77.3.
                         Assert.Equal("77.3", MP_Value("1", DB_MP_Convert2_DLL(UseMPType.CHOL).ToString, "77.34", DB_PParas_Type_Enum.BG))
                     End Sub)
    End Sub

    <Fact>
    Public Sub SlotList_OffersTheSlotsOfSlotTypeShow_WithAllLast_AndOlderDatabasesTheFirstThree()
        WithMainForm(Sub(frm)
                         Dim slots As New SlotComboBox
                         Dim values = Function() slots.ComboBox1.Items.Cast(Of DataRowView).Select(Function(r) CInt(r(1))).ToArray
                         ' The value is a bit mask where bit k offers slot k, so 1+4+16 yields
                         ' slots 0, 2 and 4, with 99 appended last.
                         dt_SoftSetting.Rows(0)("SlotTypeShow") = 1 + 4 + 16
                         slots.addSlotData(SlotComboBox.ComboBoxType.Query)
                         Assert.Equal({0, 2, 4, 99}, values())
                         Assert.Equal(0, slots.ComboBox1.SelectedValue)
                         ' With DBVersion 110, one below the seeded 111, the Edit list offers only
                         ' 0, 1 and 2, whatever the mask says.
                         dt_SoftSetting.Rows(0)("DBVersion") = 110
                         slots.addSlotData(SlotComboBox.ComboBoxType.Edit)
                         Assert.Equal({0, 1, 2}, values())
                     End Sub)
    End Sub

End Class
