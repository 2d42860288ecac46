''' <summary>
''' A descriptor T of two one-byte values: GAIN at byte 0, signed and scaled by 0.5 (a raw -3 is -1.5),
''' and LIMIT at byte 1, whose range is the formula {GAIN} * #B.
''' </summary>
Public Module FormulaDescriptor
    ''' <summary>
    ''' Builds in memory the device dataset that the descriptor reader takes: an empty TabCan, the
    ''' byte-order flag, empty tables for the other calibration kinds, and the scaling, formula and
    ''' value rows of type T.
    ''' </summary>
    Public Function Device() As DataSet
        Dim db As New DataSet
        db.Tables.Add("TabCan")
        db.Tables.Add("Microchip").Columns.Add("MC_LSBMSB")
        db.Tables("Microchip").Rows.Add(True)
        For Each name In {"CalibrationLimits", "CalibrationCurves", "CalibrationMaps", "CalibrationCuboids"}
            db.Tables.Add(name).Columns.Add("CalibrationTypeID")
        Next
        For Each t In {("Groups", "ID"), ("CalibrationScalings", "ID Type G1 O1 G2 O2 RangeCorrectionModeForEquiSpacedBP"), ("CalibrationFormulas", "ID CalibrationTypeID Formula InverseFormula"),
                       ("CalibrationValues", "CalibrationTypeID GroupID FactoryName Var_Unit Type OffsetByte OffsetBit NByte NBit NByteSingleValue Signed Var_Format Var_ScalingID Var_FormulaID Var_MinEdit Var_MaxEdit")}
            db.Tables.Add(t.Item1)
            ' Each space-separated name becomes an untyped column, so every value is stored as
            ' given.
            For Each c In t.Item2.Split(" "c) : db.Tables(t.Item1).Columns.Add(c) : Next
        Next
        db.Tables("Groups").Rows.Add("g1")
        ' Scaling S1, type 1, gain 0.5 and offset 0: a raw -3 gives -1.5.
        db.Tables("CalibrationScalings").Rows.Add("S1", 1, 0.5, 0, 0, 1, 0)
        db.Tables("CalibrationFormulas").Rows.Add("F1", "T", "{GAIN} * #B", "")
        ' GAIN is one signed byte at offset 0, scaled by S1 and editable from -64 to 63.
        db.Tables("CalibrationValues").Rows.Add("T", "g1", "GAIN", "", 1, 0, 0, 1, 0, 1, True, "0", "S1", "", -64, 63)
        ' LIMIT is one unsigned byte at offset 1; it uses S1 and takes its range from formula F1.
        db.Tables("CalibrationValues").Rows.Add("T", "g1", "LIMIT", "", 1, 1, 0, 1, 0, 1, False, "0", "S1", "F1", -1000, 1000)
        Return db
    End Function
End Module
