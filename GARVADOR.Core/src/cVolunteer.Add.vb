' Saves one volunteer record as a new database row: the object's answer fields become a single SQL
' INSERT, sent through the shared data client, and the new row's number is read back. Add
' implements the IDatabaseObject insert contract for this partial class. Control runs in order:
' apply the replica flag, build the column list, build the values in the same order, execute, then
' reset the object's tracking state so it counts as saved.
Imports fenvibex.DataTools

Partial Public Class cVolunteer
    Implements IDatabaseObject
#Region " Private Variables "

#End Region

#Region " Methods "
    ''' <summary>
    ''' Returns True once the row is written and the object's identity and tracking fields are
    ''' updated. Any failure is rethrown, so callers never see a False result from this method.
    ''' </summary>
    Public Function Add() As Boolean _
      Implements IDatabaseObject.Add
        Add = False
        Try
            ' This runs before the statement is built, so whatever setting rNew changes is already
            ' in place when the insert is assembled.
            If m_bIsReplica Then rNew = True

            Dim sSql As String

            ' Each column name carries a trailing ", " so lines can be added or removed uniformly.
            ' The order here must match the VALUES list exactly, because the two lists are paired
            ' only by position. For example, questione5 is absent from both lists, which keeps
            ' questione6 paired with its own value.
            sSql = "INSERT INTO [Volunteer]" & _
      " (PersonID, " & _
      "QuestionA1, " & _
      "QuestionA2, " & _
      "QuestionA3, " & _
      "QuestionA4, " & _
      "QuestionA5, " & _
      "QuestionA6, " & _
      "QuestionA7, " & _
      "QuestionA8, " & _
      "QuestionA9, " & _
      "QuestionA10, " & _
      "QuestionB1, " & _
      "questionB2, " & _
      "Questionb3, " & _
      "questionb4, " & _
      "questionb5, " & _
      "questionb6, " & _
      "questionb7, " & _
      "questionb8, " & _
      "questionb9, " & _
      "questionb10, " & _
      "questionb11, " & _
      "questionc1, " & _
      "questionc2, " & _
      "questionc3, " & _
      "questionc4, " & _
      "questionc5, " & _
      "questionc6, " & _
      "questiond1, " & _
      "questiond2, " & _
      "questiond3, " & _
      "questiond4, " & _
      "questiond5, " & _
      "questiond6, " & _
      "questione1, " & _
      "questione2, " & _
      "questione3, " & _
      "questione4, " & _
      "questione6, " & _
      "questione7, " & _
      "questione8, " & _
      "questione9, " & _
      "questione10, " & _
      "questione11, " & _
      "questione12, " & _
      "questione13, " & _
      "questione14, " & _
      "questione15, " & _
      "questionf1, " & _
      "f1specify, " & _
      "questionf2, " & _
      "f2specify, " & _
      "questionf3, " & _
      "f3specify, " & _
      "questionf4, " & _
      "f4specify, " & _
      "questionf5, " & _
      "f5specify, " & _
      "questionf6, " & _
      "f6specify, " & _
      "questiong1, " & _
      "questiong2, " & _
      "questiong3, " & _
      "questiong4, " & _
      "questiong5, " & _
      "questiong6, " & _
      "questiong7, " & _
      "questiong8, " & _
      "rNew, " & _
      "rchange, "
            ' Strips the ", " left after the last column name, so "rchange, " becomes "rchange".
            sSql = sSql.Remove(sSql.Length - 2, 2)
            ' A zero PersonID equals Nothing for an Integer, so it is written as Null. For
            ' example, 0 gives "Null" and 42 gives "42". A Boolean field that is False is written
            ' as 0, and one that is True is concatenated as the Boolean itself. A specify text is
            ' compared with Nothing, which also matches an empty string, so an empty entry becomes
            ' Null. Any other text goes through CDataClientBase.Quote.
            sSql &= ") VALUES (" & _
      IIf(m_iPersonID <> Nothing, m_iPersonID, "Null") & ", " & _
      IIf(m_bQuestionA1, m_bQuestionA1, "0") & ", " & _
      IIf(m_bQuestionA2, m_bQuestionA2, "0") & ", " & _
      IIf(m_bQuestionA3, m_bQuestionA3, "0") & ", " & _
      IIf(m_bQuestionA4, m_bQuestionA4, "0") & ", " & _
      IIf(m_bQuestionA5, m_bQuestionA5, "0") & ", " & _
      IIf(m_bQuestionA6, m_bQuestionA6, "0") & ", " & _
      IIf(m_bQuestionA7, m_bQuestionA7, "0") & ", " & _
      IIf(m_bQuestionA8, m_bQuestionA8, "0") & ", " & _
      IIf(m_bQuestionA9, m_bQuestionA9, "0") & ", " & _
      IIf(m_bQuestionA10, m_bQuestionA10, "0") & ", " & _
      IIf(m_bQuestionB1, m_bQuestionB1, "0") & ", " & _
      IIf(m_bquestionB2, m_bquestionB2, "0") & ", " & _
      IIf(m_bQuestionb3, m_bQuestionb3, "0") & ", " & _
      IIf(m_bquestionb4, m_bquestionb4, "0") & ", " & _
      IIf(m_bquestionb5, m_bquestionb5, "0") & ", " & _
      IIf(m_bquestionb6, m_bquestionb6, "0") & ", " & _
      IIf(m_bquestionb7, m_bquestionb7, "0") & ", " & _
      IIf(m_bquestionb8, m_bquestionb8, "0") & ", " & _
      IIf(m_bquestionb9, m_bquestionb9, "0") & ", " & _
      IIf(m_bquestionb10, m_bquestionb10, "0") & ", " & _
      IIf(m_bquestionb11, m_bquestionb11, "0") & ", " & _
      IIf(m_bquestionc1, m_bquestionc1, "0") & ", " & _
      IIf(m_bquestionc2, m_bquestionc2, "0") & ", " & _
      IIf(m_bquestionc3, m_bquestionc3, "0") & ", " & _
      IIf(m_bquestionc4, m_bquestionc4, "0") & ", " & _
      IIf(m_bquestionc5, m_bquestionc5, "0") & ", " & _
      IIf(m_bquestionc6, m_bquestionc6, "0") & ", " & _
      IIf(m_bquestiond1, m_bquestiond1, "0") & ", " & _
      IIf(m_bquestiond2, m_bquestiond2, "0") & ", " & _
      IIf(m_bquestiond3, m_bquestiond3, "0") & ", " & _
      IIf(m_bquestiond4, m_bquestiond4, "0") & ", " & _
      IIf(m_bquestiond5, m_bquestiond5, "0") & ", " & _
      IIf(m_bquestiond6, m_bquestiond6, "0") & ", " & _
      IIf(m_bquestione1, m_bquestione1, "0") & ", " & _
      IIf(m_bquestione2, m_bquestione2, "0") & ", " & _
      IIf(m_bquestione3, m_bquestione3, "0") & ", " & _
      IIf(m_bquestione4, m_bquestione4, "0") & ", " & _
      IIf(m_bquestione6, m_bquestione6, "0") & ", " & _
      IIf(m_bquestione7, m_bquestione7, "0") & ", " & _
      IIf(m_bquestione8, m_bquestione8, "0") & ", " & _
      IIf(m_bquestione9, m_bquestione9, "0") & ", " & _
      IIf(m_bquestione10, m_bquestione10, "0") & ", " & _
      IIf(m_bquestione11, m_bquestione11, "0") & ", " & _
      IIf(m_bquestione12, m_bquestione12, "0") & ", " & _
      IIf(m_bquestione13, m_bquestione13, "0") & ", " & _
      IIf(m_bquestione14, m_bquestione14, "0") & ", " & _
      IIf(m_bquestione15, m_bquestione15, "0") & ", " & _
      IIf(m_bquestionf1, m_bquestionf1, "0") & ", " & _
      IIf(m_sf1specify <> Nothing, CDataClientBase.Quote(m_sf1specify), "Null") & ", " & _
      IIf(m_bquestionf2, m_bquestionf2, "0") & ", " & _
      IIf(m_sf2specify <> Nothing, CDataClientBase.Quote(m_sf2specify), "Null") & ", " & _
      IIf(m_bquestionf3, m_bquestionf3, "0") & ", " & _
      IIf(m_sf3specify <> Nothing, CDataClientBase.Quote(m_sf3specify), "Null") & ", " & _
      IIf(m_bquestionf4, m_bquestionf4, "0") & ", " & _
      IIf(m_sf4specify <> Nothing, CDataClientBase.Quote(m_sf4specify), "Null") & ", " & _
      IIf(m_bquestionf5, m_bquestionf5, "0") & ", " & _
      IIf(m_sf5specify <> Nothing, CDataClientBase.Quote(m_sf5specify), "Null") & ", " & _
      IIf(m_bquestionf6, m_bquestionf6, "0") & ", " & _
      IIf(m_sf6specify <> Nothing, CDataClientBase.Quote(m_sf6specify), "Null") & ", " & _
      IIf(m_bquestiong1, m_bquestiong1, "0") & ", " & _
      IIf(m_bquestiong2, m_bquestiong2, "0") & ", " & _
      IIf(m_bquestiong3, m_bquestiong3, "0") & ", " & _
      IIf(m_bquestiong4, m_bquestiong4, "0") & ", " & _
      IIf(m_bquestiong5, m_bquestiong5, "0") & ", " & _
      IIf(m_bquestiong6, m_bquestiong6, "0") & ", " & _
      IIf(m_bquestiong7, m_bquestiong7, "0") & ", " & _
      IIf(m_bquestiong8, m_bquestiong8, "0") & ", " & _
      IIf(m_brNew, m_brNew, "0") & ", " & _
      IIf(m_brchange, m_brchange, "0") & ", " & _
      ""
            ' The list ends with ", " followed by an empty string, so removing the last two
            ' characters drops the final separator before the closing parenthesis.
            sSql = sSql.Remove(sSql.Length - 2, 2)
            sSql &= ")"
            ' The number of the row just inserted is read back with the insert.
            m_iHID = CInt(m_oDataClient.ExecuteInsert(sSql))

            ' Clears the new-record flag so the object is treated as already stored from here on.
            m_bIsNew = False
            ' Clears the pending-change set, since every field has just been written.
            m_UpdateHash.Clear()
            ' Keeps the hash of the object's text form, taken right after the insert, as the
            ' baseline for the saved state.
            m_OriginalHashCode = ToString.GetHashCode
            Add = True
        Catch ex As Exception
            ' Rethrows the caught exception. Add has not been set to True at this point, and the
            ' tracking fields above stay unchanged when the insert fails.
            Throw ex
        End Try
    End Function

#End Region

End Class
