' Builds an in-memory DataSet that lays out this volunteer's form answers as seven
' question-and-answer tables, named A through G. ClassToDataSet checks the m_ds field, which it
' shares with the rest of the partial class. If m_ds is empty, the method creates each table, adds
' one row per form item holding a fixed label and the matching member value, and keeps the result
' in m_ds. If m_ds is already set, it returns that dataset unchanged. Nothing in this file clears
' m_ds, so the answer members are read only on the first call that finds m_ds empty.
Option Strict On
Option Explicit On

Imports fenvibex.DataTools

Partial Public Class cVolunteer
    Implements IDatabaseObject

    ''' <summary>
    ''' Takes the member variables and dumps their contents into a dataset.
    ''' </summary>
    ''' <returns> dataset containing the values of the member variables of this class. (Volunteer Information ) </returns>
    Public Function ClassToDataSet() As System.Data.DataSet
        ' The dataset is built lazily and cached. A second call skips this whole block and returns
        ' the same DataSet object, so answers changed after the first call are not re-read and
        ' edits a caller makes to the returned tables are seen by later callers.
        If m_ds Is Nothing Then
            m_ds = New DataSet
            ' Every table below is later reached by position, not by name. The order of the
            ' Tables.Add calls must therefore stay A, B, C, D, E, F, G so that names and indexes 0
            ' through 6 line up. Inserting a table anywhere but the end would shift every later
            ' index.
            m_ds.Tables.Add("A")
            With m_ds.Tables(0)
                ' Columns added with only a name get the default DataColumn type, String, so the
                ' Answer values are stored in string-typed columns. The same two column names are
                ' repeated in every table so readers can treat all seven tables the same way.
                .Columns.Add("Question")
                .Columns.Add("Answer")
            End With

            ' NewRow only creates a row that matches the table's columns; the row is not part of
            ' the table until Rows.Add runs. The single row variable is reused for every item,
            ' which works because each row is added before the variable is pointed at a new one.
            Dim row As DataRow = m_ds.Tables(0).NewRow
            row("Question") = "Working on Fundraising"
            row("Answer") = QuestionA1
            ' Rows keep their insertion order, so a reader walking Rows in sequence sees the items
            ' in the order listed here. In table A that is fundraising as row 0 through
            ' accessibility surveys as row 7, giving 8 rows in all.
            m_ds.Tables(0).Rows.Add(row)

            row = m_ds.Tables(0).NewRow
            row("Question") = "Going to Rallies"
            row("Answer") = QuestionA2
            m_ds.Tables(0).Rows.Add(row)

            row = m_ds.Tables(0).NewRow
            row("Question") = "Working on Special Events"
            row("Answer") = QuestionA3
            m_ds.Tables(0).Rows.Add(row)

            row = m_ds.Tables(0).NewRow
            row("Question") = "Making Posters for Ralies / Special Events"
            row("Answer") = QuestionA4
            m_ds.Tables(0).Rows.Add(row)

            row = m_ds.Tables(0).NewRow
            row("Question") = "Writing Letters (to Public Officials, etc.)"
            row("Answer") = QuestionA5
            m_ds.Tables(0).Rows.Add(row)

            row = m_ds.Tables(0).NewRow
            row("Question") = "Making Phone Calls"
            row("Answer") = QuestionA6
            m_ds.Tables(0).Rows.Add(row)

            row = m_ds.Tables(0).NewRow
            row("Question") = "Public Speaking"
            row("Answer") = QuestionA7
            m_ds.Tables(0).Rows.Add(row)

            row = m_ds.Tables(0).NewRow
            row("Question") = "Accessibility Surveys"
            row("Answer") = QuestionA8
            m_ds.Tables(0).Rows.Add(row)


            ' Table B holds 11 rows: eight topic items followed by three availability items. The
            ' availability labels are the same text used again in table E. Nothing makes Question
            ' unique, so the repeated labels live side by side in separate tables.
            m_ds.Tables.Add("B")
            With m_ds.Tables(1)
                .Columns.Add("Question")
                .Columns.Add("Answer")
            End With

            ' From here on, each block targets a table by its numeric index; each index must match
            ' the position of the table that was just added, or rows would land in the wrong
            ' table.
            row = m_ds.Tables(1).NewRow
            row("Question") = "ADA / Accessibility"
            row("Answer") = QuestionB1
            m_ds.Tables(1).Rows.Add(row)

            row = m_ds.Tables(1).NewRow
            row("Question") = "Integrated Employment Issues"
            row("Answer") = questionB2
            m_ds.Tables(1).Rows.Add(row)

            row = m_ds.Tables(1).NewRow
            row("Question") = "Integrated / Inclusive Education"
            row("Answer") = Questionb3
            m_ds.Tables(1).Rows.Add(row)

            row = m_ds.Tables(1).NewRow
            row("Question") = "Integrated / Accessible Recreation"
            row("Answer") = questionb4
            m_ds.Tables(1).Rows.Add(row)

            row = m_ds.Tables(1).NewRow
            row("Question") = "Health Insurance / Health Care"
            row("Answer") = questionb5
            m_ds.Tables(1).Rows.Add(row)

            row = m_ds.Tables(1).NewRow
            row("Question") = "Against Assisted Suicide"
            row("Answer") = questionb6
            m_ds.Tables(1).Rows.Add(row)

            row = m_ds.Tables(1).NewRow
            row("Question") = "Home Health Care Issues"
            row("Answer") = questionb7
            m_ds.Tables(1).Rows.Add(row)

            row = m_ds.Tables(1).NewRow
            row("Question") = "Accessible Transportation Issues"
            row("Answer") = questionb8
            m_ds.Tables(1).Rows.Add(row)

            row = m_ds.Tables(1).NewRow
            row("Question") = "Available: Weekdays"
            row("Answer") = questionb9
            m_ds.Tables(1).Rows.Add(row)

            row = m_ds.Tables(1).NewRow
            row("Question") = "Available: Weeknights"
            row("Answer") = questionb10
            m_ds.Tables(1).Rows.Add(row)

            row = m_ds.Tables(1).NewRow
            row("Question") = "Available: Weekends"
            row("Answer") = questionb11
            m_ds.Tables(1).Rows.Add(row)


            ' Table C has the same two-column layout and receives 6 rows, drawn from questionc1
            ' through questionc6 in order.
            m_ds.Tables.Add("C")
            With m_ds.Tables(2)
                .Columns.Add("Question")
                .Columns.Add("Answer")
            End With

            row = m_ds.Tables(2).NewRow
            row("Question") = "Bulk Mailings"
            row("Answer") = questionc1
            m_ds.Tables(2).Rows.Add(row)

            row = m_ds.Tables(2).NewRow
            row("Question") = "Answering Phones / Reception"
            row("Answer") = questionc2
            m_ds.Tables(2).Rows.Add(row)

            row = m_ds.Tables(2).NewRow
            row("Question") = "Janitorial - Inside Building"
            row("Answer") = questionc3
            m_ds.Tables(2).Rows.Add(row)

            row = m_ds.Tables(2).NewRow
            row("Question") = "Janitorial - Outside Building"
            row("Answer") = questionc4
            m_ds.Tables(2).Rows.Add(row)

            row = m_ds.Tables(2).NewRow
            row("Question") = "Typing (can also be done at home)"
            row("Answer") = questionc5
            m_ds.Tables(2).Rows.Add(row)

            row = m_ds.Tables(2).NewRow
            row("Question") = "Making Copies"
            row("Answer") = questionc6
            m_ds.Tables(2).Rows.Add(row)


            ' Table D has the same two-column layout and receives 5 rows, drawn from questiond1
            ' through questiond5 in order.
            m_ds.Tables.Add("D")
            With m_ds.Tables(3)
                .Columns.Add("Question")
                .Columns.Add("Answer")
            End With

            row = m_ds.Tables(3).NewRow
            row("Question") = "Computers / Software"
            row("Answer") = questiond1
            m_ds.Tables(3).Rows.Add(row)

            row = m_ds.Tables(3).NewRow
            row("Question") = "Office Furniture"
            row("Answer") = questiond2
            m_ds.Tables(3).Rows.Add(row)

            row = m_ds.Tables(3).NewRow
            row("Question") = "Office Supplies"
            row("Answer") = questiond3
            m_ds.Tables(3).Rows.Add(row)

            row = m_ds.Tables(3).NewRow
            row("Question") = "Household Items, Furniture"
            row("Answer") = questiond4
            m_ds.Tables(3).Rows.Add(row)

            row = m_ds.Tables(3).NewRow
            row("Question") = "Disability-Related Items"
            row("Answer") = questiond5
            m_ds.Tables(3).Rows.Add(row)


            ' Table E receives 14 rows. The first eleven are activity items and the last three are
            ' availability items, which reuse the labels from table B but are filled from
            ' questione13 through questione15.
            m_ds.Tables.Add("E")
            With m_ds.Tables(4)
                .Columns.Add("Question")
                .Columns.Add("Answer")
            End With

            row = m_ds.Tables(4).NewRow
            row("Question") = "Talking with People with Similiar Disabilities"
            row("Answer") = questione1
            m_ds.Tables(4).Rows.Add(row)

            row = m_ds.Tables(4).NewRow
            row("Question") = "Talking with Another Family Member"
            row("Answer") = questione2
            m_ds.Tables(4).Rows.Add(row)

            row = m_ds.Tables(4).NewRow
            row("Question") = "Giving Rides - Your Car"
            row("Answer") = questione3
            m_ds.Tables(4).Rows.Add(row)

            row = m_ds.Tables(4).NewRow
            row("Question") = "Giving Rides - Their Car"
            row("Answer") = questione4
            m_ds.Tables(4).Rows.Add(row)

            ' The Answer for this label is taken from questione6, and the row before took
            ' questione4, so in table E the member suffix does not match the row position. Row
            ' index 4 holds questione6, and every later row in this table is likewise one behind
            ' its suffix.
            row = m_ds.Tables(4).NewRow
            row("Question") = "Training to do Household Tasks"
            row("Answer") = questione6
            m_ds.Tables(4).Rows.Add(row)

            row = m_ds.Tables(4).NewRow
            row("Question") = "Employment / Career Mentoring"
            row("Answer") = questione7
            m_ds.Tables(4).Rows.Add(row)

            row = m_ds.Tables(4).NewRow
            row("Question") = "Recreation / Sports Mentoring"
            row("Answer") = questione8
            m_ds.Tables(4).Rows.Add(row)

            row = m_ds.Tables(4).NewRow
            row("Question") = "Reading onto Tape"
            row("Answer") = questione9
            m_ds.Tables(4).Rows.Add(row)

            row = m_ds.Tables(4).NewRow
            row("Question") = "Reading or Writing for a Consumer"
            row("Answer") = questione10
            m_ds.Tables(4).Rows.Add(row)

            row = m_ds.Tables(4).NewRow
            row("Question") = "Attending Meetings"
            row("Answer") = questione11
            m_ds.Tables(4).Rows.Add(row)

            row = m_ds.Tables(4).NewRow
            row("Question") = "Teaching Someone to use a Computer"
            row("Answer") = questione12
            m_ds.Tables(4).Rows.Add(row)

            row = m_ds.Tables(4).NewRow
            ' These three availability rows sit at indexes 11, 12 and 13 of table E, after all the
            ' activity rows.
            row("Question") = "Available: Weekdays"
            row("Answer") = questione13
            m_ds.Tables(4).Rows.Add(row)

            row = m_ds.Tables(4).NewRow
            row("Question") = "Available: Weeknights"
            row("Answer") = questione14
            m_ds.Tables(4).Rows.Add(row)

            row = m_ds.Tables(4).NewRow
            row("Question") = "Available: Weekends"
            row("Answer") = questione15
            m_ds.Tables(4).Rows.Add(row)

            ' Table F is the only table with a third column. A reader that assumes exactly two
            ' columns per table will miss the Specifics values unless it checks this table's
            ' column count.
            m_ds.Tables.Add("F")
            With m_ds.Tables(5)
                .Columns.Add("Question")
                .Columns.Add("Answer")
                ' Like the other columns, Specifics is created by name alone and so has the
                ' default String type.
                .Columns.Add("Specifics")
            End With

            row = m_ds.Tables(5).NewRow
            row("Question") = "Office / Clerical (Specify)"
            row("Answer") = questionf1
            ' Each F row pairs a questionfN answer with its matching fNspecify text. The Specifics
            ' cell is filled on the same row before Rows.Add, so the answer and its detail always
            ' stay together in one row.
            row("Specifics") = f1specify
            m_ds.Tables(5).Rows.Add(row)

            row = m_ds.Tables(5).NewRow
            row("Question") = "Computer (Specify)"
            row("Answer") = questionf2
            row("Specifics") = f2specify
            m_ds.Tables(5).Rows.Add(row)

            row = m_ds.Tables(5).NewRow
            row("Question") = "Fine Arts / Perfoming Arts (Specify)"
            row("Answer") = questionf3
            row("Specifics") = f3specify
            m_ds.Tables(5).Rows.Add(row)

            row = m_ds.Tables(5).NewRow
            row("Question") = "Teaching or Tutoring (Specify)"
            row("Answer") = questionf4
            row("Specifics") = f4specify
            m_ds.Tables(5).Rows.Add(row)

            row = m_ds.Tables(5).NewRow
            row("Question") = "Former / Current Profession (Specify)"
            row("Answer") = questionf5
            row("Specifics") = f5specify
            m_ds.Tables(5).Rows.Add(row)


            ' Table G is the last table, at index 6, and receives 8 rows. The first five cover
            ' where the volunteer will work and the last three cover group-size preference.
            m_ds.Tables.Add("G")
            With m_ds.Tables(6)
                .Columns.Add("Question")
                .Columns.Add("Answer")
            End With

            row = m_ds.Tables(6).NewRow
            row("Question") = "At my Home"
            row("Answer") = questiong1
            m_ds.Tables(6).Rows.Add(row)

            row = m_ds.Tables(6).NewRow
            row("Question") = "At the Center"
            row("Answer") = questiong2
            m_ds.Tables(6).Rows.Add(row)

            row = m_ds.Tables(6).NewRow
            row("Question") = "In Public Areas - Indoors"
            row("Answer") = questiong3
            m_ds.Tables(6).Rows.Add(row)

            row = m_ds.Tables(6).NewRow
            row("Question") = "In Public Areas - Outdoors"
            row("Answer") = questiong4
            m_ds.Tables(6).Rows.Add(row)

            row = m_ds.Tables(6).NewRow
            row("Question") = "In Crowded Areas"
            row("Answer") = questiong5
            m_ds.Tables(6).Rows.Add(row)

            row = m_ds.Tables(6).NewRow
            row("Question") = "I prefer: One-on-One activities"
            row("Answer") = questiong6
            m_ds.Tables(6).Rows.Add(row)

            row = m_ds.Tables(6).NewRow
            row("Question") = "I prefer: Small Group Activities"
            row("Answer") = questiong7
            m_ds.Tables(6).Rows.Add(row)

            row = m_ds.Tables(6).NewRow
            row("Question") = "I prefer: Large Group Activities"
            row("Answer") = questiong8
            m_ds.Tables(6).Rows.Add(row)

        End If

        ' Whether the dataset was just built or built on an earlier call, the same cached m_ds
        ' instance is returned. Callers all share one object rather than getting their own copies.
        Return m_ds
    End Function

End Class
