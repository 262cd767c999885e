' Loads a volunteer's questionnaire answers from the DataSet held in m_ds into the class's
' question properties. DatasetToClass reads tables named A through G. Row N of each table is taken
' as the Nth question of that section, and its "Answer" column is read, plus a "Specifics" column
' for table F. Database nulls become False for answers and Nothing for specifics. m_ds must be
' filled before the call, because the method only reads it and reports whether it was present.
Imports fenvibex.DataTools


Partial Public Class cVolunteer
    Implements IDatabaseObject

#Region "MEthods"

    ''' <summary>
    ''' Mapping is purely positional: a row's index, not any key column, decides which question it
    ''' answers. The tables must therefore arrive in a fixed row order, with at least as many rows
    ''' as are read here (8, 11, 6, 5, 14, 5 and 8 for A to G). A shorter table makes Rows(n) throw
    ''' IndexOutOfRangeException, and properties set before that point keep their new values.
    ''' </summary>
    Public Function DatasetToClass() As Boolean

        ' Stays False only when there is no dataset to read; any lookup failure inside the block
        ' surfaces as an exception rather than as a False result.
        Dim bRet As Boolean = False

        ' Checks only for a missing dataset. A missing table name makes Tables("X") return
        ' Nothing, so the following Rows access fails with NullReferenceException.
        If m_ds Is Nothing = False Then
            ' IIf is a function, so both branches are evaluated before the choice: the Answer cell
            ' is read twice, and the line fails if the row is missing whatever the cell holds. IIf
            ' returns Object, so the value is converted to the property's type on assignment; a
            ' DBNull cell, such as an unanswered question, yields False.
            QuestionA1 = IIf(IsDBNull(m_ds.Tables("A").Rows(0).Item("Answer")), False, m_ds.Tables("A").Rows(0).Item("Answer"))
            QuestionA2 = IIf(IsDBNull(m_ds.Tables("A").Rows(1).Item("Answer")), False, m_ds.Tables("A").Rows(1).Item("Answer"))
            QuestionA3 = IIf(IsDBNull(m_ds.Tables("A").Rows(2).Item("Answer")), False, m_ds.Tables("A").Rows(2).Item("Answer"))
            QuestionA4 = IIf(IsDBNull(m_ds.Tables("A").Rows(3).Item("Answer")), False, m_ds.Tables("A").Rows(3).Item("Answer"))
            QuestionA5 = IIf(IsDBNull(m_ds.Tables("A").Rows(4).Item("Answer")), False, m_ds.Tables("A").Rows(4).Item("Answer"))
            QuestionA6 = IIf(IsDBNull(m_ds.Tables("A").Rows(5).Item("Answer")), False, m_ds.Tables("A").Rows(5).Item("Answer"))
            QuestionA7 = IIf(IsDBNull(m_ds.Tables("A").Rows(6).Item("Answer")), False, m_ds.Tables("A").Rows(6).Item("Answer"))
            QuestionA8 = IIf(IsDBNull(m_ds.Tables("A").Rows(7).Item("Answer")), False, m_ds.Tables("A").Rows(7).Item("Answer"))


            ' Section B spans rows 0 to 10, eleven answers, with the same null-to-False rule as
            ' section A.
            QuestionB1 = IIf(IsDBNull(m_ds.Tables("B").Rows(0).Item("Answer")), False, m_ds.Tables("B").Rows(0).Item("Answer"))
            questionB2 = IIf(IsDBNull(m_ds.Tables("B").Rows(1).Item("Answer")), False, m_ds.Tables("B").Rows(1).Item("Answer"))
            Questionb3 = IIf(IsDBNull(m_ds.Tables("B").Rows(2).Item("Answer")), False, m_ds.Tables("B").Rows(2).Item("Answer"))
            questionb4 = IIf(IsDBNull(m_ds.Tables("B").Rows(3).Item("Answer")), False, m_ds.Tables("B").Rows(3).Item("Answer"))
            questionb5 = IIf(IsDBNull(m_ds.Tables("B").Rows(4).Item("Answer")), False, m_ds.Tables("B").Rows(4).Item("Answer"))
            questionb6 = IIf(IsDBNull(m_ds.Tables("B").Rows(5).Item("Answer")), False, m_ds.Tables("B").Rows(5).Item("Answer"))
            questionb7 = IIf(IsDBNull(m_ds.Tables("B").Rows(6).Item("Answer")), False, m_ds.Tables("B").Rows(6).Item("Answer"))
            questionb8 = IIf(IsDBNull(m_ds.Tables("B").Rows(7).Item("Answer")), False, m_ds.Tables("B").Rows(7).Item("Answer"))
            questionb9 = IIf(IsDBNull(m_ds.Tables("B").Rows(8).Item("Answer")), False, m_ds.Tables("B").Rows(8).Item("Answer"))
            questionb10 = IIf(IsDBNull(m_ds.Tables("B").Rows(9).Item("Answer")), False, m_ds.Tables("B").Rows(9).Item("Answer"))
            questionb11 = IIf(IsDBNull(m_ds.Tables("B").Rows(10).Item("Answer")), False, m_ds.Tables("B").Rows(10).Item("Answer"))

            ' Section C reads six rows, 0 through 5; section D below reads five.
            questionc1 = IIf(IsDBNull(m_ds.Tables("C").Rows(0).Item("Answer")), False, m_ds.Tables("C").Rows(0).Item("Answer"))
            questionc2 = IIf(IsDBNull(m_ds.Tables("C").Rows(1).Item("Answer")), False, m_ds.Tables("C").Rows(1).Item("Answer"))
            questionc3 = IIf(IsDBNull(m_ds.Tables("C").Rows(2).Item("Answer")), False, m_ds.Tables("C").Rows(2).Item("Answer"))
            questionc4 = IIf(IsDBNull(m_ds.Tables("C").Rows(3).Item("Answer")), False, m_ds.Tables("C").Rows(3).Item("Answer"))
            questionc5 = IIf(IsDBNull(m_ds.Tables("C").Rows(4).Item("Answer")), False, m_ds.Tables("C").Rows(4).Item("Answer"))
            questionc6 = IIf(IsDBNull(m_ds.Tables("C").Rows(5).Item("Answer")), False, m_ds.Tables("C").Rows(5).Item("Answer"))

            questiond1 = IIf(IsDBNull(m_ds.Tables("D").Rows(0).Item("Answer")), False, m_ds.Tables("D").Rows(0).Item("Answer"))
            questiond2 = IIf(IsDBNull(m_ds.Tables("D").Rows(1).Item("Answer")), False, m_ds.Tables("D").Rows(1).Item("Answer"))
            questiond3 = IIf(IsDBNull(m_ds.Tables("D").Rows(2).Item("Answer")), False, m_ds.Tables("D").Rows(2).Item("Answer"))
            questiond4 = IIf(IsDBNull(m_ds.Tables("D").Rows(3).Item("Answer")), False, m_ds.Tables("D").Rows(3).Item("Answer"))
            questiond5 = IIf(IsDBNull(m_ds.Tables("D").Rows(4).Item("Answer")), False, m_ds.Tables("D").Rows(4).Item("Answer"))

            ' Section E reads fourteen rows, 0 through 13. Each row feeds the property named on
            ' the same line, so these lines alone decide which answer lands in which property.
            questione1 = IIf(IsDBNull(m_ds.Tables("E").Rows(0).Item("Answer")), False, m_ds.Tables("E").Rows(0).Item("Answer"))
            questione2 = IIf(IsDBNull(m_ds.Tables("E").Rows(1).Item("Answer")), False, m_ds.Tables("E").Rows(1).Item("Answer"))
            questione3 = IIf(IsDBNull(m_ds.Tables("E").Rows(2).Item("Answer")), False, m_ds.Tables("E").Rows(2).Item("Answer"))
            questione4 = IIf(IsDBNull(m_ds.Tables("E").Rows(3).Item("Answer")), False, m_ds.Tables("E").Rows(3).Item("Answer"))
            questione6 = IIf(IsDBNull(m_ds.Tables("E").Rows(4).Item("Answer")), False, m_ds.Tables("E").Rows(4).Item("Answer"))
            questione7 = IIf(IsDBNull(m_ds.Tables("E").Rows(5).Item("Answer")), False, m_ds.Tables("E").Rows(5).Item("Answer"))
            questione8 = IIf(IsDBNull(m_ds.Tables("E").Rows(6).Item("Answer")), False, m_ds.Tables("E").Rows(6).Item("Answer"))
            questione9 = IIf(IsDBNull(m_ds.Tables("E").Rows(7).Item("Answer")), False, m_ds.Tables("E").Rows(7).Item("Answer"))
            questione10 = IIf(IsDBNull(m_ds.Tables("E").Rows(8).Item("Answer")), False, m_ds.Tables("E").Rows(8).Item("Answer"))
            questione11 = IIf(IsDBNull(m_ds.Tables("E").Rows(9).Item("Answer")), False, m_ds.Tables("E").Rows(9).Item("Answer"))
            questione12 = IIf(IsDBNull(m_ds.Tables("E").Rows(10).Item("Answer")), False, m_ds.Tables("E").Rows(10).Item("Answer"))
            questione13 = IIf(IsDBNull(m_ds.Tables("E").Rows(11).Item("Answer")), False, m_ds.Tables("E").Rows(11).Item("Answer"))
            questione14 = IIf(IsDBNull(m_ds.Tables("E").Rows(12).Item("Answer")), False, m_ds.Tables("E").Rows(12).Item("Answer"))
            questione15 = IIf(IsDBNull(m_ds.Tables("E").Rows(13).Item("Answer")), False, m_ds.Tables("E").Rows(13).Item("Answer"))


            ' Each F row carries two values, the Answer flag and a free-text Specifics cell, read
            ' from the same row so the detail stays paired with its answer.
            questionf1 = IIf(IsDBNull(m_ds.Tables("F").Rows(0).Item("Answer")), False, m_ds.Tables("F").Rows(0).Item("Answer"))
            ' A null Specifics becomes Nothing rather than False, so an absent detail is never
            ' mistaken for a Boolean default.
            f1specify = IIf(IsDBNull(m_ds.Tables("F").Rows(0).Item("Specifics")), Nothing, m_ds.Tables("F").Rows(0).Item("Specifics"))

            questionf2 = IIf(IsDBNull(m_ds.Tables("F").Rows(1).Item("Answer")), False, m_ds.Tables("F").Rows(1).Item("Answer"))
            f2specify = IIf(IsDBNull(m_ds.Tables("F").Rows(1).Item("Specifics")), Nothing, m_ds.Tables("F").Rows(1).Item("Specifics"))

            questionf3 = IIf(IsDBNull(m_ds.Tables("F").Rows(2).Item("Answer")), False, m_ds.Tables("F").Rows(2).Item("Answer"))
            f3specify = IIf(IsDBNull(m_ds.Tables("F").Rows(2).Item("Specifics")), Nothing, m_ds.Tables("F").Rows(2).Item("Specifics"))

            questionf4 = IIf(IsDBNull(m_ds.Tables("F").Rows(3).Item("Answer")), False, m_ds.Tables("F").Rows(3).Item("Answer"))
            f4specify = IIf(IsDBNull(m_ds.Tables("F").Rows(3).Item("Specifics")), Nothing, m_ds.Tables("F").Rows(3).Item("Specifics"))

            questionf5 = IIf(IsDBNull(m_ds.Tables("F").Rows(4).Item("Answer")), False, m_ds.Tables("F").Rows(4).Item("Answer"))
            f5specify = IIf(IsDBNull(m_ds.Tables("F").Rows(4).Item("Specifics")), Nothing, m_ds.Tables("F").Rows(4).Item("Specifics"))

            ' Section G is the last one read, eight rows 0 through 7, after which every table has
            ' been consumed.
            questiong1 = IIf(IsDBNull(m_ds.Tables("G").Rows(0).Item("Answer")), False, m_ds.Tables("G").Rows(0).Item("Answer"))
            questiong2 = IIf(IsDBNull(m_ds.Tables("G").Rows(1).Item("Answer")), False, m_ds.Tables("G").Rows(1).Item("Answer"))
            questiong3 = IIf(IsDBNull(m_ds.Tables("G").Rows(2).Item("Answer")), False, m_ds.Tables("G").Rows(2).Item("Answer"))
            questiong4 = IIf(IsDBNull(m_ds.Tables("G").Rows(3).Item("Answer")), False, m_ds.Tables("G").Rows(3).Item("Answer"))
            questiong5 = IIf(IsDBNull(m_ds.Tables("G").Rows(4).Item("Answer")), False, m_ds.Tables("G").Rows(4).Item("Answer"))
            questiong6 = IIf(IsDBNull(m_ds.Tables("G").Rows(5).Item("Answer")), False, m_ds.Tables("G").Rows(5).Item("Answer"))
            questiong7 = IIf(IsDBNull(m_ds.Tables("G").Rows(6).Item("Answer")), False, m_ds.Tables("G").Rows(6).Item("Answer"))
            questiong8 = IIf(IsDBNull(m_ds.Tables("G").Rows(7).Item("Answer")), False, m_ds.Tables("G").Rows(7).Item("Answer"))

            ' Reached only after all seven tables are read without an exception, so True means
            ' every question property assigned above was overwritten from m_ds.
            bRet = True
        End If
        ' The result only tells a missing dataset from a completed load; a malformed table shape
        ' reaches the caller as an exception instead.
        Return bRet
    End Function
#End Region

End Class
