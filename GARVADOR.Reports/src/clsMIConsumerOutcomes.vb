''' <summary>
''' One row of the [ConsumerOutcomes] table. Setters record each changed column in m_UpdateHash
''' so that Update writes only those. A hash of ToString taken at load, add or update lets
''' Update refuse to write when another user has changed the row in the meantime.
''' </summary>
Public Class clsMIConsumerOutcomes
	Implements fenvibex.DataTools.IDatabaseObject
	'local private variable to hold original hashcode
	Private m_OriginalHashCode As Integer = 0

	'local variable(s) to hold property value(s)
	Private m_iID As Integer = 0
	''' <summary>
	''' Stored like the counts below: Add writes 0 as Null and Load leaves a NULL at 0. It goes into
	''' m_UpdateHash under the key "ReportID" like every other column, so Update can rewrite it on
	''' an existing row.
	''' </summary>
	Private m_iReportID As Integer = 0
	''' <summary>
	''' Counts default to 0. Add writes 0 as Null, and Load turns Null back into 0, so a count
	''' of zero and a missing value read the same.
	''' </summary>
	Private m_iAccessibility_EnhancedGoods As Integer = 0
	Private m_iAccessibility_EnhancedHome As Integer = 0
	Private m_iAccessibility_Other As Integer = 0
	''' <summary>
	''' Field, property, m_UpdateHash key, Load column name, ToString label and INSERT column all
	''' use this exact spelling. A key that differs from the column by one letter makes the UPDATE
	''' name a column the table does not have.
	''' </summary>
	Private m_iAT_Aquired As Integer = 0
	Private m_iAT_Funds As Integer = 0
	Private m_iAT_Info As Integer = 0
	Private m_iAT_IncreasedUse As Integer = 0
	Private m_iAT_Repaired As Integer = 0
	Private m_iAT_Other As Integer = 0
	Private m_iEducation_Aquired As Integer = 0
	Private m_iEducation_CompletedTraining As Integer = 0
	Private m_iEducation_EnrolledTraining As Integer = 0
	Private m_iEducation_IncreasedILSkills As Integer = 0
	Private m_iEducation_Other As Integer = 0
	Private m_iEmployment_ImprovedJobStatus As Integer = 0
	Private m_iEmployment_IncreasedKnowledge As Integer = 0
	Private m_iEmployment_IncreasedWorkSearch As Integer = 0
	Private m_iEmployment_Maintained As Integer = 0
	Private m_iEmployment_Obtained As Integer = 0
	Private m_iEmployment_ObtainedViaMedicaid As Integer = 0
	Private m_iEmployment_ObtainedVolunteer As Integer = 0
	Private m_iEmployment_Other As Integer = 0
	''' <summary>
	''' This group spells "Acquired" while AT, Education, Housing, OCS and Transportation use
	''' "Aquired". Each key string must match its own column, so copy names from the table rather
	''' than retyping them by pattern.
	''' </summary>
	Private m_iHealthCare_AcquiredIns As Integer = 0
	Private m_iHealthCare_AcquiredHealthCare As Integer = 0
	Private m_iHealthCare_IncreaseKnowledgeHealthy As Integer = 0
	Private m_iHealthCare_Other As Integer = 0
	Private m_iHousing_AquiredHousing As Integer = 0
	Private m_iHousing_Financial As Integer = 0
	Private m_iHousing_IncreasedKnowledge As Integer = 0
	Private m_iHousing_SecuredCompliance As Integer = 0
	Private m_iHousing_Other As Integer = 0
	Private m_iOCS_SubMaintained As Integer = 0
	Private m_iOCS_UnSubMaintained As Integer = 0
	Private m_iOCS_SubMovedFromNursingHome As Integer = 0
	Private m_iOCS_UnSubMovedFromNursingHome As Integer = 0
	Private m_iOCS_SubMovedFromRestorative As Integer = 0
	Private m_iOCS_UnSubMovedFromRestorative As Integer = 0
	Private m_iOCS_SubMovedFromCorrective As Integer = 0
	Private m_iOCS_UnSubMovedFromCorrective As Integer = 0
	''' <summary>
	''' Sits among the OCS fields and keeps that position in ToString, Load and both INSERT lists.
	''' The INSERT column list and its VALUES list are matched only by position, so moving it in one
	''' list and not the other shifts every later value into the wrong column.
	''' </summary>
	Private m_iREL_Other As Integer = 0
	Private m_iOCS_Prevented As Integer = 0
	Private m_iOCS_AquiredFinancial As Integer = 0
	Private m_iOCS_AquiredPA As Integer = 0
	Private m_iOCS_AquiredOther As Integer = 0
	Private m_iOCS_IncreasedAwareness As Integer = 0
	Private m_iOCS_Other As Integer = 0
	Private m_iRec_KnowledgeAcquired As Integer = 0
	Private m_iRec_AccessAcquired As Integer = 0
	Private m_iRec_Other As Integer = 0
	Private m_iTransportation_AquiredAccess As Integer = 0
	Private m_iTransportation_AquiredFinances As Integer = 0
	Private m_iTransportation_AquiredKnowledge As Integer = 0
	Private m_iTransportation_AquiredSkills As Integer = 0
	Private m_iTransportation_Other As Integer = 0
	''' <summary>
	''' Last field in every list: ToString, Load, the INSERT columns and the INSERT values. A new
	''' column added after it needs a line in each of those, plus a field, a property, a Changed
	''' event and a line in Clear.
	''' </summary>
	Private m_iOther_Total As Integer = 0
	''' <summary>
	''' Each Changed event is raised by its setter only when the value really changes. That
	''' includes Load, for every non-zero column. Clear raises none.
	''' </summary>
	Public Event ReportIDChanged As EventHandler
	''' <summary>
	''' Handlers run synchronously inside the setter. During Load the events fire in column order,
	''' so a handler for this event already sees ID and ReportID set, while every count read after
	''' this one still holds the 0 that Clear left.
	''' </summary>
	Public Event Accessibility_EnhancedGoodsChanged As EventHandler
	Public Event Accessibility_EnhancedHomeChanged As EventHandler
	Public Event Accessibility_OtherChanged As EventHandler
	Public Event AT_AquiredChanged As EventHandler
	Public Event AT_FundsChanged As EventHandler
	Public Event AT_InfoChanged As EventHandler
	Public Event AT_IncreasedUseChanged As EventHandler
	Public Event AT_RepairedChanged As EventHandler
	Public Event AT_OtherChanged As EventHandler
	Public Event Education_AquiredChanged As EventHandler
	Public Event Education_CompletedTrainingChanged As EventHandler
	Public Event Education_EnrolledTrainingChanged As EventHandler
	Public Event Education_IncreasedILSkillsChanged As EventHandler
	Public Event Education_OtherChanged As EventHandler
	Public Event Employment_ImprovedJobStatusChanged As EventHandler
	Public Event Employment_IncreasedKnowledgeChanged As EventHandler
	Public Event Employment_IncreasedWorkSearchChanged As EventHandler
	Public Event Employment_MaintainedChanged As EventHandler
	Public Event Employment_ObtainedChanged As EventHandler
	Public Event Employment_ObtainedViaMedicaidChanged As EventHandler
	Public Event Employment_ObtainedVolunteerChanged As EventHandler
	Public Event Employment_OtherChanged As EventHandler
	Public Event HealthCare_AcquiredInsChanged As EventHandler
	Public Event HealthCare_AcquiredHealthCareChanged As EventHandler
	Public Event HealthCare_IncreaseKnowledgeHealthyChanged As EventHandler
	Public Event HealthCare_OtherChanged As EventHandler
	Public Event Housing_AquiredHousingChanged As EventHandler
	Public Event Housing_FinancialChanged As EventHandler
	Public Event Housing_IncreasedKnowledgeChanged As EventHandler
	Public Event Housing_SecuredComplianceChanged As EventHandler
	Public Event Housing_OtherChanged As EventHandler
	Public Event OCS_SubMaintainedChanged As EventHandler
	Public Event OCS_UnSubMaintainedChanged As EventHandler
	Public Event OCS_SubMovedFromNursingHomeChanged As EventHandler
	Public Event OCS_UnSubMovedFromNursingHomeChanged As EventHandler
	Public Event OCS_SubMovedFromRestorativeChanged As EventHandler
	Public Event OCS_UnSubMovedFromRestorativeChanged As EventHandler
	Public Event OCS_SubMovedFromCorrectiveChanged As EventHandler
	Public Event OCS_UnSubMovedFromCorrectiveChanged As EventHandler
	Public Event REL_OtherChanged As EventHandler
	Public Event OCS_PreventedChanged As EventHandler
	Public Event OCS_AquiredFinancialChanged As EventHandler
	Public Event OCS_AquiredPAChanged As EventHandler
	Public Event OCS_AquiredOtherChanged As EventHandler
	Public Event OCS_IncreasedAwarenessChanged As EventHandler
	Public Event OCS_OtherChanged As EventHandler
	Public Event Rec_KnowledgeAcquiredChanged As EventHandler
	Public Event Rec_AccessAcquiredChanged As EventHandler
	Public Event Rec_OtherChanged As EventHandler
	Public Event Transportation_AquiredAccessChanged As EventHandler
	Public Event Transportation_AquiredFinancesChanged As EventHandler
	Public Event Transportation_AquiredKnowledgeChanged As EventHandler
	Public Event Transportation_AquiredSkillsChanged As EventHandler
	Public Event Transportation_OtherChanged As EventHandler
	''' <summary>
	''' Last event raised during Load. It fires after every other column has been read but before
	''' m_UpdateHash is emptied, so a handler here still sees HasChanges True for a freshly loading
	''' record.
	''' </summary>
	Public Event Other_TotalChanged As EventHandler

	''' <summary>
	''' Same value as ID: 0 until the record has been loaded or added.
	''' </summary>
	Public ReadOnly Property UniqueIdentifier() As Integer Implements fenvibex.DataTools.IDatabaseObject.UniqueIdentifier
		Get
			Return ID
		End Get
	End Property
	''' <summary>
	''' This is the Unique Identification number for this item.
	''' </summary>
	Public ReadOnly Property ID() As Integer
		Get
			' Only Load, Add and Clear assign m_iID, and there is no setter. Callers cannot point
			' an object at another row except by calling Load, and Update and Delete always target
			' whatever value is held here.
			Return m_iID
		End Get
	End Property
	''' <summary>
	''' Discards unsaved changes and reads the row again. The ID is copied first because Clear
	''' sets it to 0. An object with ID 0 is left as it is.
	''' </summary>
	Public Sub ReLoad() Implements fenvibex.DataTools.IDatabaseObject.ReLoad
		' Without this test a new object would be cleared, losing any values set on it, and then
		' queried for ID 0.
		If (ID <> 0) Then
			Dim temp As Integer = ID
			' Clear empties m_UpdateHash first, so every pending change is dropped before the row
			' is read again.
			Clear()
			' Load clears the object again before reading, so the row's values replace everything.
			' The Boolean result is not checked: if the row has since been removed, the object
			' ends with ID 0, all counts 0 and IsNew True.
			Load(temp)
		End If
	End Sub
	''' <summary>
	''' This is how we tell if this object has been changed from the original object.
	''' </summary>
	Public Overloads Function GetHashCode() As Integer Implements fenvibex.DataTools.IDatabaseObject.GetHashCode
		' Depends on every value listed in ToString, so the result changes whenever any stored
		' field changes. Two objects with the same field values give the same result, which is
		' what the comparison in Update relies on.
		Return Me.ToString().GetHashCode()
	End Function
	''' <summary>
	''' Load writes this after ID and before every count, so its Changed handler runs while the
	''' counts still hold 0 from Clear.
	''' </summary>
	Public Property ReportID() As Integer
		Get
			Return m_iReportID
		End Get
		Set
			' Assigning the current value records nothing and raises no event.
			If m_iReportID <> Value Then
				' The field is assigned before the entry is recorded and the event raised, so
				' ToString, and therefore GetHashCode, already show the new value when a handler
				' runs.
				m_iReportID = Value
				' The key is used verbatim as the column name in the UPDATE statement, so it
				' must match the column in [ConsumerOutcomes] exactly. Setting a changed
				' property again replaces the pending value rather than adding a second key,
				' which Hashtable.Add would reject.
				If m_UpdateHash.ContainsKey("ReportID") Then
					m_UpdateHash.Item("ReportID") = m_iReportID
				Else
					m_UpdateHash.Add("ReportID", m_iReportID)
				End If
				' Raised after the change is recorded, so a handler that reads HasChanges
				' already sees True.
				RaiseEvent ReportIDChanged(Me, New EventArgs)
			End If
		End Set
	End Property
       ''' <summary>
       ''' Same pattern as ReportID: a new value goes into m_UpdateHash under the column name, and
       ''' the matching Changed event is raised. Every count property below follows it.
       ''' </summary>
       Public Property Accessibility_EnhancedGoods() As Integer
           Get
               Return m_iAccessibility_EnhancedGoods
           End Get
           Set(value As Integer)
               ' There is no range check. Negative values and anything within Integer range are
               ' stored and written as they stand, for example -1 becomes
               ' "Accessibility_EnhancedGoods = -1" in the SET list of Update. Add writes -1 as
               ' well, because only 0 turns into Null.
               If m_iAccessibility_EnhancedGoods <> value Then
                   m_iAccessibility_EnhancedGoods = value
                   If m_UpdateHash.ContainsKey("Accessibility_EnhancedGoods") Then
                       m_UpdateHash.Item("Accessibility_EnhancedGoods") = m_iAccessibility_EnhancedGoods
                   Else
                       m_UpdateHash.Add("Accessibility_EnhancedGoods", m_iAccessibility_EnhancedGoods)
                   End If
                   ' RaiseEvent does nothing when no handler is attached, so an object with no
                   ' listeners pays only for the hash update.
                   RaiseEvent Accessibility_EnhancedGoodsChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Accessibility_EnhancedHome() As Integer
           Get
               Return m_iAccessibility_EnhancedHome
           End Get
           Set(value As Integer)
               ' For example, if the loaded value is 2 and it is set to 5, the entry holds 5.
               ' Setting it back to 2 replaces the entry with 2 rather than removing it, so Update
               ' still sends "Accessibility_EnhancedHome = 2".
               If m_iAccessibility_EnhancedHome <> value Then
                   m_iAccessibility_EnhancedHome = value
                   If m_UpdateHash.ContainsKey("Accessibility_EnhancedHome") Then
                       m_UpdateHash.Item("Accessibility_EnhancedHome") = m_iAccessibility_EnhancedHome
                   Else
                       m_UpdateHash.Add("Accessibility_EnhancedHome", m_iAccessibility_EnhancedHome)
                   End If
                   RaiseEvent Accessibility_EnhancedHomeChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Accessibility_Other() As Integer
           Get
               Return m_iAccessibility_Other
           End Get
           Set(value As Integer)
               If m_iAccessibility_Other <> value Then
                   m_iAccessibility_Other = value
                   If m_UpdateHash.ContainsKey("Accessibility_Other") Then
                       m_UpdateHash.Item("Accessibility_Other") = m_iAccessibility_Other
                   Else
                       m_UpdateHash.Add("Accessibility_Other", m_iAccessibility_Other)
                   End If
                   RaiseEvent Accessibility_OtherChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property AT_Aquired() As Integer
           Get
               Return m_iAT_Aquired
           End Get
           Set(value As Integer)
               ' Setting a count to 0 records an entry of 0, and Update writes the literal
               ' "AT_Aquired = 0", not Null as Add would. Load reads either one back as 0.
               If m_iAT_Aquired <> value Then
                   m_iAT_Aquired = value
                   If m_UpdateHash.ContainsKey("AT_Aquired") Then
                       m_UpdateHash.Item("AT_Aquired") = m_iAT_Aquired
                   Else
                       m_UpdateHash.Add("AT_Aquired", m_iAT_Aquired)
                   End If
                   RaiseEvent AT_AquiredChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property AT_Funds() As Integer
           Get
               Return m_iAT_Funds
           End Get
           Set(value As Integer)
               If m_iAT_Funds <> value Then
                   m_iAT_Funds = value
                   If m_UpdateHash.ContainsKey("AT_Funds") Then
                       m_UpdateHash.Item("AT_Funds") = m_iAT_Funds
                   Else
                       m_UpdateHash.Add("AT_Funds", m_iAT_Funds)
                   End If
                   RaiseEvent AT_FundsChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property AT_Info() As Integer
           Get
               Return m_iAT_Info
           End Get
           Set(value As Integer)
               If m_iAT_Info <> value Then
                   m_iAT_Info = value
                   If m_UpdateHash.ContainsKey("AT_Info") Then
                       m_UpdateHash.Item("AT_Info") = m_iAT_Info
                   Else
                       m_UpdateHash.Add("AT_Info", m_iAT_Info)
                   End If
                   RaiseEvent AT_InfoChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property AT_IncreasedUse() As Integer
           Get
               Return m_iAT_IncreasedUse
           End Get
           Set(value As Integer)
               If m_iAT_IncreasedUse <> value Then
                   m_iAT_IncreasedUse = value
                   If m_UpdateHash.ContainsKey("AT_IncreasedUse") Then
                       m_UpdateHash.Item("AT_IncreasedUse") = m_iAT_IncreasedUse
                   Else
                       m_UpdateHash.Add("AT_IncreasedUse", m_iAT_IncreasedUse)
                   End If
                   RaiseEvent AT_IncreasedUseChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property AT_Repaired() As Integer
           Get
               Return m_iAT_Repaired
           End Get
           Set(value As Integer)
               If m_iAT_Repaired <> value Then
                   m_iAT_Repaired = value
                   If m_UpdateHash.ContainsKey("AT_Repaired") Then
                       m_UpdateHash.Item("AT_Repaired") = m_iAT_Repaired
                   Else
                       m_UpdateHash.Add("AT_Repaired", m_iAT_Repaired)
                   End If
                   RaiseEvent AT_RepairedChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property AT_Other() As Integer
           Get
               Return m_iAT_Other
           End Get
           Set(value As Integer)
               If m_iAT_Other <> value Then
                   m_iAT_Other = value
                   If m_UpdateHash.ContainsKey("AT_Other") Then
                       m_UpdateHash.Item("AT_Other") = m_iAT_Other
                   Else
                       m_UpdateHash.Add("AT_Other", m_iAT_Other)
                   End If
                   RaiseEvent AT_OtherChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Education_Aquired() As Integer
           Get
               Return m_iEducation_Aquired
           End Get
           Set(value As Integer)
               If m_iEducation_Aquired <> value Then
                   m_iEducation_Aquired = value
                   If m_UpdateHash.ContainsKey("Education_Aquired") Then
                       m_UpdateHash.Item("Education_Aquired") = m_iEducation_Aquired
                   Else
                       m_UpdateHash.Add("Education_Aquired", m_iEducation_Aquired)
                   End If
                   RaiseEvent Education_AquiredChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Education_CompletedTraining() As Integer
           Get
               Return m_iEducation_CompletedTraining
           End Get
           Set(value As Integer)
               If m_iEducation_CompletedTraining <> value Then
                   m_iEducation_CompletedTraining = value
                   If m_UpdateHash.ContainsKey("Education_CompletedTraining") Then
                       m_UpdateHash.Item("Education_CompletedTraining") = m_iEducation_CompletedTraining
                   Else
                       m_UpdateHash.Add("Education_CompletedTraining", m_iEducation_CompletedTraining)
                   End If
                   RaiseEvent Education_CompletedTrainingChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Education_EnrolledTraining() As Integer
           Get
               Return m_iEducation_EnrolledTraining
           End Get
           Set(value As Integer)
               If m_iEducation_EnrolledTraining <> value Then
                   m_iEducation_EnrolledTraining = value
                   If m_UpdateHash.ContainsKey("Education_EnrolledTraining") Then
                       m_UpdateHash.Item("Education_EnrolledTraining") = m_iEducation_EnrolledTraining
                   Else
                       m_UpdateHash.Add("Education_EnrolledTraining", m_iEducation_EnrolledTraining)
                   End If
                   RaiseEvent Education_EnrolledTrainingChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Education_IncreasedILSkills() As Integer
           Get
               Return m_iEducation_IncreasedILSkills
           End Get
           Set(value As Integer)
               If m_iEducation_IncreasedILSkills <> value Then
                   m_iEducation_IncreasedILSkills = value
                   If m_UpdateHash.ContainsKey("Education_IncreasedILSkills") Then
                       m_UpdateHash.Item("Education_IncreasedILSkills") = m_iEducation_IncreasedILSkills
                   Else
                       m_UpdateHash.Add("Education_IncreasedILSkills", m_iEducation_IncreasedILSkills)
                   End If
                   RaiseEvent Education_IncreasedILSkillsChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Education_Other() As Integer
           Get
               Return m_iEducation_Other
           End Get
           Set(value As Integer)
               If m_iEducation_Other <> value Then
                   m_iEducation_Other = value
                   If m_UpdateHash.ContainsKey("Education_Other") Then
                       m_UpdateHash.Item("Education_Other") = m_iEducation_Other
                   Else
                       m_UpdateHash.Add("Education_Other", m_iEducation_Other)
                   End If
                   RaiseEvent Education_OtherChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Employment_ImprovedJobStatus() As Integer
           Get
               Return m_iEmployment_ImprovedJobStatus
           End Get
           Set(value As Integer)
               If m_iEmployment_ImprovedJobStatus <> value Then
                   m_iEmployment_ImprovedJobStatus = value
                   If m_UpdateHash.ContainsKey("Employment_ImprovedJobStatus") Then
                       m_UpdateHash.Item("Employment_ImprovedJobStatus") = m_iEmployment_ImprovedJobStatus
                   Else
                       m_UpdateHash.Add("Employment_ImprovedJobStatus", m_iEmployment_ImprovedJobStatus)
                   End If
                   RaiseEvent Employment_ImprovedJobStatusChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Employment_IncreasedKnowledge() As Integer
           Get
               Return m_iEmployment_IncreasedKnowledge
           End Get
           Set(value As Integer)
               If m_iEmployment_IncreasedKnowledge <> value Then
                   m_iEmployment_IncreasedKnowledge = value
                   If m_UpdateHash.ContainsKey("Employment_IncreasedKnowledge") Then
                       m_UpdateHash.Item("Employment_IncreasedKnowledge") = m_iEmployment_IncreasedKnowledge
                   Else
                       m_UpdateHash.Add("Employment_IncreasedKnowledge", m_iEmployment_IncreasedKnowledge)
                   End If
                   RaiseEvent Employment_IncreasedKnowledgeChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Employment_IncreasedWorkSearch() As Integer
           Get
               Return m_iEmployment_IncreasedWorkSearch
           End Get
           Set(value As Integer)
               If m_iEmployment_IncreasedWorkSearch <> value Then
                   m_iEmployment_IncreasedWorkSearch = value
                   If m_UpdateHash.ContainsKey("Employment_IncreasedWorkSearch") Then
                       m_UpdateHash.Item("Employment_IncreasedWorkSearch") = m_iEmployment_IncreasedWorkSearch
                   Else
                       m_UpdateHash.Add("Employment_IncreasedWorkSearch", m_iEmployment_IncreasedWorkSearch)
                   End If
                   RaiseEvent Employment_IncreasedWorkSearchChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Employment_Maintained() As Integer
           Get
               Return m_iEmployment_Maintained
           End Get
           Set(value As Integer)
               If m_iEmployment_Maintained <> value Then
                   m_iEmployment_Maintained = value
                   If m_UpdateHash.ContainsKey("Employment_Maintained") Then
                       m_UpdateHash.Item("Employment_Maintained") = m_iEmployment_Maintained
                   Else
                       m_UpdateHash.Add("Employment_Maintained", m_iEmployment_Maintained)
                   End If
                   RaiseEvent Employment_MaintainedChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Employment_Obtained() As Integer
           Get
               Return m_iEmployment_Obtained
           End Get
           Set(value As Integer)
               If m_iEmployment_Obtained <> value Then
                   m_iEmployment_Obtained = value
                   If m_UpdateHash.ContainsKey("Employment_Obtained") Then
                       m_UpdateHash.Item("Employment_Obtained") = m_iEmployment_Obtained
                   Else
                       m_UpdateHash.Add("Employment_Obtained", m_iEmployment_Obtained)
                   End If
                   RaiseEvent Employment_ObtainedChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Employment_ObtainedViaMedicaid() As Integer
           Get
               Return m_iEmployment_ObtainedViaMedicaid
           End Get
           Set(value As Integer)
               If m_iEmployment_ObtainedViaMedicaid <> value Then
                   m_iEmployment_ObtainedViaMedicaid = value
                   If m_UpdateHash.ContainsKey("Employment_ObtainedViaMedicaid") Then
                       m_UpdateHash.Item("Employment_ObtainedViaMedicaid") = m_iEmployment_ObtainedViaMedicaid
                   Else
                       m_UpdateHash.Add("Employment_ObtainedViaMedicaid", m_iEmployment_ObtainedViaMedicaid)
                   End If
                   RaiseEvent Employment_ObtainedViaMedicaidChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Employment_ObtainedVolunteer() As Integer
           Get
               Return m_iEmployment_ObtainedVolunteer
           End Get
           Set(value As Integer)
               If m_iEmployment_ObtainedVolunteer <> value Then
                   m_iEmployment_ObtainedVolunteer = value
                   If m_UpdateHash.ContainsKey("Employment_ObtainedVolunteer") Then
                       m_UpdateHash.Item("Employment_ObtainedVolunteer") = m_iEmployment_ObtainedVolunteer
                   Else
                       m_UpdateHash.Add("Employment_ObtainedVolunteer", m_iEmployment_ObtainedVolunteer)
                   End If
                   RaiseEvent Employment_ObtainedVolunteerChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Employment_Other() As Integer
           Get
               Return m_iEmployment_Other
           End Get
           Set(value As Integer)
               If m_iEmployment_Other <> value Then
                   m_iEmployment_Other = value
                   If m_UpdateHash.ContainsKey("Employment_Other") Then
                       m_UpdateHash.Item("Employment_Other") = m_iEmployment_Other
                   Else
                       m_UpdateHash.Add("Employment_Other", m_iEmployment_Other)
                   End If
                   RaiseEvent Employment_OtherChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property HealthCare_AcquiredIns() As Integer
           Get
               Return m_iHealthCare_AcquiredIns
           End Get
           Set(value As Integer)
               If m_iHealthCare_AcquiredIns <> value Then
                   m_iHealthCare_AcquiredIns = value
                   If m_UpdateHash.ContainsKey("HealthCare_AcquiredIns") Then
                       m_UpdateHash.Item("HealthCare_AcquiredIns") = m_iHealthCare_AcquiredIns
                   Else
                       m_UpdateHash.Add("HealthCare_AcquiredIns", m_iHealthCare_AcquiredIns)
                   End If
                   RaiseEvent HealthCare_AcquiredInsChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property HealthCare_AcquiredHealthCare() As Integer
           Get
               Return m_iHealthCare_AcquiredHealthCare
           End Get
           Set(value As Integer)
               If m_iHealthCare_AcquiredHealthCare <> value Then
                   m_iHealthCare_AcquiredHealthCare = value
                   If m_UpdateHash.ContainsKey("HealthCare_AcquiredHealthCare") Then
                       m_UpdateHash.Item("HealthCare_AcquiredHealthCare") = m_iHealthCare_AcquiredHealthCare
                   Else
                       m_UpdateHash.Add("HealthCare_AcquiredHealthCare", m_iHealthCare_AcquiredHealthCare)
                   End If
                   RaiseEvent HealthCare_AcquiredHealthCareChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       ''' <summary>
       ''' The key uses "Increase", while Employment_IncreasedKnowledge and
       ''' Housing_IncreasedKnowledge use "Increased". Each key must match its own column exactly.
       ''' </summary>
       Public Property HealthCare_IncreaseKnowledgeHealthy() As Integer
           Get
               Return m_iHealthCare_IncreaseKnowledgeHealthy
           End Get
           Set(value As Integer)
               If m_iHealthCare_IncreaseKnowledgeHealthy <> value Then
                   m_iHealthCare_IncreaseKnowledgeHealthy = value
                   If m_UpdateHash.ContainsKey("HealthCare_IncreaseKnowledgeHealthy") Then
                       m_UpdateHash.Item("HealthCare_IncreaseKnowledgeHealthy") = m_iHealthCare_IncreaseKnowledgeHealthy
                   Else
                       m_UpdateHash.Add("HealthCare_IncreaseKnowledgeHealthy", m_iHealthCare_IncreaseKnowledgeHealthy)
                   End If
                   RaiseEvent HealthCare_IncreaseKnowledgeHealthyChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property HealthCare_Other() As Integer
           Get
               Return m_iHealthCare_Other
           End Get
           Set(value As Integer)
               If m_iHealthCare_Other <> value Then
                   m_iHealthCare_Other = value
                   If m_UpdateHash.ContainsKey("HealthCare_Other") Then
                       m_UpdateHash.Item("HealthCare_Other") = m_iHealthCare_Other
                   Else
                       m_UpdateHash.Add("HealthCare_Other", m_iHealthCare_Other)
                   End If
                   RaiseEvent HealthCare_OtherChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Housing_AquiredHousing() As Integer
           Get
               Return m_iHousing_AquiredHousing
           End Get
           Set(value As Integer)
               If m_iHousing_AquiredHousing <> value Then
                   m_iHousing_AquiredHousing = value
                   If m_UpdateHash.ContainsKey("Housing_AquiredHousing") Then
                       m_UpdateHash.Item("Housing_AquiredHousing") = m_iHousing_AquiredHousing
                   Else
                       m_UpdateHash.Add("Housing_AquiredHousing", m_iHousing_AquiredHousing)
                   End If
                   RaiseEvent Housing_AquiredHousingChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Housing_Financial() As Integer
           Get
               Return m_iHousing_Financial
           End Get
           Set(value As Integer)
               If m_iHousing_Financial <> value Then
                   m_iHousing_Financial = value
                   If m_UpdateHash.ContainsKey("Housing_Financial") Then
                       m_UpdateHash.Item("Housing_Financial") = m_iHousing_Financial
                   Else
                       m_UpdateHash.Add("Housing_Financial", m_iHousing_Financial)
                   End If
                   RaiseEvent Housing_FinancialChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Housing_IncreasedKnowledge() As Integer
           Get
               Return m_iHousing_IncreasedKnowledge
           End Get
           Set(value As Integer)
               If m_iHousing_IncreasedKnowledge <> value Then
                   m_iHousing_IncreasedKnowledge = value
                   If m_UpdateHash.ContainsKey("Housing_IncreasedKnowledge") Then
                       m_UpdateHash.Item("Housing_IncreasedKnowledge") = m_iHousing_IncreasedKnowledge
                   Else
                       m_UpdateHash.Add("Housing_IncreasedKnowledge", m_iHousing_IncreasedKnowledge)
                   End If
                   RaiseEvent Housing_IncreasedKnowledgeChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Housing_SecuredCompliance() As Integer
           Get
               Return m_iHousing_SecuredCompliance
           End Get
           Set(value As Integer)
               If m_iHousing_SecuredCompliance <> value Then
                   m_iHousing_SecuredCompliance = value
                   If m_UpdateHash.ContainsKey("Housing_SecuredCompliance") Then
                       m_UpdateHash.Item("Housing_SecuredCompliance") = m_iHousing_SecuredCompliance
                   Else
                       m_UpdateHash.Add("Housing_SecuredCompliance", m_iHousing_SecuredCompliance)
                   End If
                   RaiseEvent Housing_SecuredComplianceChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Housing_Other() As Integer
           Get
               Return m_iHousing_Other
           End Get
           Set(value As Integer)
               If m_iHousing_Other <> value Then
                   m_iHousing_Other = value
                   If m_UpdateHash.ContainsKey("Housing_Other") Then
                       m_UpdateHash.Item("Housing_Other") = m_iHousing_Other
                   Else
                       m_UpdateHash.Add("Housing_Other", m_iHousing_Other)
                   End If
                   RaiseEvent Housing_OtherChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_SubMaintained() As Integer
           Get
               Return m_iOCS_SubMaintained
           End Get
           Set(value As Integer)
               If m_iOCS_SubMaintained <> value Then
                   m_iOCS_SubMaintained = value
                   ' The key string is the only link between this property and its column in
                   ' Update. Renaming the property alone changes nothing in the SQL, but changing
                   ' the key changes which column the UPDATE targets.
                   If m_UpdateHash.ContainsKey("OCS_SubMaintained") Then
                       m_UpdateHash.Item("OCS_SubMaintained") = m_iOCS_SubMaintained
                   Else
                       m_UpdateHash.Add("OCS_SubMaintained", m_iOCS_SubMaintained)
                   End If
                   RaiseEvent OCS_SubMaintainedChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_UnSubMaintained() As Integer
           Get
               Return m_iOCS_UnSubMaintained
           End Get
           Set(value As Integer)
               If m_iOCS_UnSubMaintained <> value Then
                   m_iOCS_UnSubMaintained = value
                   If m_UpdateHash.ContainsKey("OCS_UnSubMaintained") Then
                       m_UpdateHash.Item("OCS_UnSubMaintained") = m_iOCS_UnSubMaintained
                   Else
                       m_UpdateHash.Add("OCS_UnSubMaintained", m_iOCS_UnSubMaintained)
                   End If
                   RaiseEvent OCS_UnSubMaintainedChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_SubMovedFromNursingHome() As Integer
           Get
               Return m_iOCS_SubMovedFromNursingHome
           End Get
           Set(value As Integer)
               If m_iOCS_SubMovedFromNursingHome <> value Then
                   m_iOCS_SubMovedFromNursingHome = value
                   If m_UpdateHash.ContainsKey("OCS_SubMovedFromNursingHome") Then
                       m_UpdateHash.Item("OCS_SubMovedFromNursingHome") = m_iOCS_SubMovedFromNursingHome
                   Else
                       m_UpdateHash.Add("OCS_SubMovedFromNursingHome", m_iOCS_SubMovedFromNursingHome)
                   End If
                   RaiseEvent OCS_SubMovedFromNursingHomeChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_UnSubMovedFromNursingHome() As Integer
           Get
               Return m_iOCS_UnSubMovedFromNursingHome
           End Get
           Set(value As Integer)
               If m_iOCS_UnSubMovedFromNursingHome <> value Then
                   m_iOCS_UnSubMovedFromNursingHome = value
                   If m_UpdateHash.ContainsKey("OCS_UnSubMovedFromNursingHome") Then
                       m_UpdateHash.Item("OCS_UnSubMovedFromNursingHome") = m_iOCS_UnSubMovedFromNursingHome
                   Else
                       m_UpdateHash.Add("OCS_UnSubMovedFromNursingHome", m_iOCS_UnSubMovedFromNursingHome)
                   End If
                   RaiseEvent OCS_UnSubMovedFromNursingHomeChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_SubMovedFromRestorative() As Integer
           Get
               Return m_iOCS_SubMovedFromRestorative
           End Get
           Set(value As Integer)
               If m_iOCS_SubMovedFromRestorative <> value Then
                   m_iOCS_SubMovedFromRestorative = value
                   If m_UpdateHash.ContainsKey("OCS_SubMovedFromRestorative") Then
                       m_UpdateHash.Item("OCS_SubMovedFromRestorative") = m_iOCS_SubMovedFromRestorative
                   Else
                       m_UpdateHash.Add("OCS_SubMovedFromRestorative", m_iOCS_SubMovedFromRestorative)
                   End If
                   RaiseEvent OCS_SubMovedFromRestorativeChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_UnSubMovedFromRestorative() As Integer
           Get
               Return m_iOCS_UnSubMovedFromRestorative
           End Get
           Set(value As Integer)
               If m_iOCS_UnSubMovedFromRestorative <> value Then
                   m_iOCS_UnSubMovedFromRestorative = value
                   If m_UpdateHash.ContainsKey("OCS_UnSubMovedFromRestorative") Then
                       m_UpdateHash.Item("OCS_UnSubMovedFromRestorative") = m_iOCS_UnSubMovedFromRestorative
                   Else
                       m_UpdateHash.Add("OCS_UnSubMovedFromRestorative", m_iOCS_UnSubMovedFromRestorative)
                   End If
                   RaiseEvent OCS_UnSubMovedFromRestorativeChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_SubMovedFromCorrective() As Integer
           Get
               Return m_iOCS_SubMovedFromCorrective
           End Get
           Set(value As Integer)
               If m_iOCS_SubMovedFromCorrective <> value Then
                   m_iOCS_SubMovedFromCorrective = value
                   If m_UpdateHash.ContainsKey("OCS_SubMovedFromCorrective") Then
                       m_UpdateHash.Item("OCS_SubMovedFromCorrective") = m_iOCS_SubMovedFromCorrective
                   Else
                       m_UpdateHash.Add("OCS_SubMovedFromCorrective", m_iOCS_SubMovedFromCorrective)
                   End If
                   RaiseEvent OCS_SubMovedFromCorrectiveChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_UnSubMovedFromCorrective() As Integer
           Get
               Return m_iOCS_UnSubMovedFromCorrective
           End Get
           Set(value As Integer)
               If m_iOCS_UnSubMovedFromCorrective <> value Then
                   m_iOCS_UnSubMovedFromCorrective = value
                   If m_UpdateHash.ContainsKey("OCS_UnSubMovedFromCorrective") Then
                       m_UpdateHash.Item("OCS_UnSubMovedFromCorrective") = m_iOCS_UnSubMovedFromCorrective
                   Else
                       m_UpdateHash.Add("OCS_UnSubMovedFromCorrective", m_iOCS_UnSubMovedFromCorrective)
                   End If
                   RaiseEvent OCS_UnSubMovedFromCorrectiveChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property REL_Other() As Integer
           Get
               Return m_iREL_Other
           End Get
           Set(value As Integer)
               If m_iREL_Other <> value Then
                   m_iREL_Other = value
                   If m_UpdateHash.ContainsKey("REL_Other") Then
                       m_UpdateHash.Item("REL_Other") = m_iREL_Other
                   Else
                       m_UpdateHash.Add("REL_Other", m_iREL_Other)
                   End If
                   RaiseEvent REL_OtherChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_Prevented() As Integer
           Get
               Return m_iOCS_Prevented
           End Get
           Set(value As Integer)
               If m_iOCS_Prevented <> value Then
                   m_iOCS_Prevented = value
                   If m_UpdateHash.ContainsKey("OCS_Prevented") Then
                       m_UpdateHash.Item("OCS_Prevented") = m_iOCS_Prevented
                   Else
                       m_UpdateHash.Add("OCS_Prevented", m_iOCS_Prevented)
                   End If
                   RaiseEvent OCS_PreventedChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_AquiredFinancial() As Integer
           Get
               Return m_iOCS_AquiredFinancial
           End Get
           Set(value As Integer)
               If m_iOCS_AquiredFinancial <> value Then
                   m_iOCS_AquiredFinancial = value
                   If m_UpdateHash.ContainsKey("OCS_AquiredFinancial") Then
                       m_UpdateHash.Item("OCS_AquiredFinancial") = m_iOCS_AquiredFinancial
                   Else
                       m_UpdateHash.Add("OCS_AquiredFinancial", m_iOCS_AquiredFinancial)
                   End If
                   RaiseEvent OCS_AquiredFinancialChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_AquiredPA() As Integer
           Get
               Return m_iOCS_AquiredPA
           End Get
           Set(value As Integer)
               If m_iOCS_AquiredPA <> value Then
                   m_iOCS_AquiredPA = value
                   If m_UpdateHash.ContainsKey("OCS_AquiredPA") Then
                       m_UpdateHash.Item("OCS_AquiredPA") = m_iOCS_AquiredPA
                   Else
                       m_UpdateHash.Add("OCS_AquiredPA", m_iOCS_AquiredPA)
                   End If
                   RaiseEvent OCS_AquiredPAChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_AquiredOther() As Integer
           Get
               Return m_iOCS_AquiredOther
           End Get
           Set(value As Integer)
               If m_iOCS_AquiredOther <> value Then
                   m_iOCS_AquiredOther = value
                   If m_UpdateHash.ContainsKey("OCS_AquiredOther") Then
                       m_UpdateHash.Item("OCS_AquiredOther") = m_iOCS_AquiredOther
                   Else
                       m_UpdateHash.Add("OCS_AquiredOther", m_iOCS_AquiredOther)
                   End If
                   RaiseEvent OCS_AquiredOtherChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_IncreasedAwareness() As Integer
           Get
               Return m_iOCS_IncreasedAwareness
           End Get
           Set(value As Integer)
               If m_iOCS_IncreasedAwareness <> value Then
                   m_iOCS_IncreasedAwareness = value
                   If m_UpdateHash.ContainsKey("OCS_IncreasedAwareness") Then
                       m_UpdateHash.Item("OCS_IncreasedAwareness") = m_iOCS_IncreasedAwareness
                   Else
                       m_UpdateHash.Add("OCS_IncreasedAwareness", m_iOCS_IncreasedAwareness)
                   End If
                   RaiseEvent OCS_IncreasedAwarenessChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property OCS_Other() As Integer
           Get
               Return m_iOCS_Other
           End Get
           Set(value As Integer)
               If m_iOCS_Other <> value Then
                   m_iOCS_Other = value
                   If m_UpdateHash.ContainsKey("OCS_Other") Then
                       m_UpdateHash.Item("OCS_Other") = m_iOCS_Other
                   Else
                       m_UpdateHash.Add("OCS_Other", m_iOCS_Other)
                   End If
                   RaiseEvent OCS_OtherChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Rec_KnowledgeAcquired() As Integer
           Get
               Return m_iRec_KnowledgeAcquired
           End Get
           Set(value As Integer)
               If m_iRec_KnowledgeAcquired <> value Then
                   m_iRec_KnowledgeAcquired = value
                   If m_UpdateHash.ContainsKey("Rec_KnowledgeAcquired") Then
                       m_UpdateHash.Item("Rec_KnowledgeAcquired") = m_iRec_KnowledgeAcquired
                   Else
                       m_UpdateHash.Add("Rec_KnowledgeAcquired", m_iRec_KnowledgeAcquired)
                   End If
                   ' Raised after the hash entry is written, like every setter here, so a handler
                   ' that calls Update from inside the event finds this change already pending.
                   RaiseEvent Rec_KnowledgeAcquiredChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Rec_AccessAcquired() As Integer
           Get
               Return m_iRec_AccessAcquired
           End Get
           Set(value As Integer)
               If m_iRec_AccessAcquired <> value Then
                   m_iRec_AccessAcquired = value
                   If m_UpdateHash.ContainsKey("Rec_AccessAcquired") Then
                       m_UpdateHash.Item("Rec_AccessAcquired") = m_iRec_AccessAcquired
                   Else
                       m_UpdateHash.Add("Rec_AccessAcquired", m_iRec_AccessAcquired)
                   End If
                   RaiseEvent Rec_AccessAcquiredChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Rec_Other() As Integer
           Get
               Return m_iRec_Other
           End Get
           Set(value As Integer)
               If m_iRec_Other <> value Then
                   m_iRec_Other = value
                   If m_UpdateHash.ContainsKey("Rec_Other") Then
                       m_UpdateHash.Item("Rec_Other") = m_iRec_Other
                   Else
                       m_UpdateHash.Add("Rec_Other", m_iRec_Other)
                   End If
                   RaiseEvent Rec_OtherChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Transportation_AquiredAccess() As Integer
           Get
               Return m_iTransportation_AquiredAccess
           End Get
           Set(value As Integer)
               If m_iTransportation_AquiredAccess <> value Then
                   m_iTransportation_AquiredAccess = value
                   If m_UpdateHash.ContainsKey("Transportation_AquiredAccess") Then
                       m_UpdateHash.Item("Transportation_AquiredAccess") = m_iTransportation_AquiredAccess
                   Else
                       m_UpdateHash.Add("Transportation_AquiredAccess", m_iTransportation_AquiredAccess)
                   End If
                   RaiseEvent Transportation_AquiredAccessChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Transportation_AquiredFinances() As Integer
           Get
               Return m_iTransportation_AquiredFinances
           End Get
           Set(value As Integer)
               If m_iTransportation_AquiredFinances <> value Then
                   m_iTransportation_AquiredFinances = value
                   If m_UpdateHash.ContainsKey("Transportation_AquiredFinances") Then
                       m_UpdateHash.Item("Transportation_AquiredFinances") = m_iTransportation_AquiredFinances
                   Else
                       m_UpdateHash.Add("Transportation_AquiredFinances", m_iTransportation_AquiredFinances)
                   End If
                   RaiseEvent Transportation_AquiredFinancesChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Transportation_AquiredKnowledge() As Integer
           Get
               Return m_iTransportation_AquiredKnowledge
           End Get
           Set(value As Integer)
               If m_iTransportation_AquiredKnowledge <> value Then
                   m_iTransportation_AquiredKnowledge = value
                   If m_UpdateHash.ContainsKey("Transportation_AquiredKnowledge") Then
                       m_UpdateHash.Item("Transportation_AquiredKnowledge") = m_iTransportation_AquiredKnowledge
                   Else
                       m_UpdateHash.Add("Transportation_AquiredKnowledge", m_iTransportation_AquiredKnowledge)
                   End If
                   RaiseEvent Transportation_AquiredKnowledgeChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Transportation_AquiredSkills() As Integer
           Get
               Return m_iTransportation_AquiredSkills
           End Get
           Set(value As Integer)
               If m_iTransportation_AquiredSkills <> value Then
                   m_iTransportation_AquiredSkills = value
                   If m_UpdateHash.ContainsKey("Transportation_AquiredSkills") Then
                       m_UpdateHash.Item("Transportation_AquiredSkills") = m_iTransportation_AquiredSkills
                   Else
                       m_UpdateHash.Add("Transportation_AquiredSkills", m_iTransportation_AquiredSkills)
                   End If
                   RaiseEvent Transportation_AquiredSkillsChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       Public Property Transportation_Other() As Integer
           Get
               Return m_iTransportation_Other
           End Get
           Set(value As Integer)
               If m_iTransportation_Other <> value Then
                   m_iTransportation_Other = value
                   If m_UpdateHash.ContainsKey("Transportation_Other") Then
                       m_UpdateHash.Item("Transportation_Other") = m_iTransportation_Other
                   Else
                       m_UpdateHash.Add("Transportation_Other", m_iTransportation_Other)
                   End If
                   RaiseEvent Transportation_OtherChanged(Me, New EventArgs)
               End If
           End Set
       End Property
       ''' <summary>
       ''' Stored and written like every other count. Nothing in this class sums the other fields
       ''' into it, so its value is whatever the caller or the row supplies.
       ''' </summary>
       Public Property Other_Total() As Integer
           Get
               Return m_iOther_Total
           End Get
           Set(value As Integer)
               If m_iOther_Total <> value Then
                   m_iOther_Total = value
                   If m_UpdateHash.ContainsKey("Other_Total") Then
                       m_UpdateHash.Item("Other_Total") = m_iOther_Total
                   Else
                       m_UpdateHash.Add("Other_Total", m_iOther_Total)
                   End If
                   RaiseEvent Other_TotalChanged(Me, New EventArgs)
               End If
           End Set
       End Property

	''' <summary>
	''' Set only in the constructor and never replaced. Load, Update, Delete and Add all run their
	''' SQL through it, and Update hands the same client to the temporary copy it builds for the
	''' comparison.
	''' </summary>
	Private m_oDataClient As fenvibex.DataTools.CDataClientBase
	''' <summary>
	''' Pending changes, keyed by column name, with the new value as the entry. Only the columns
	''' present here are written by Update.
	''' </summary>
	Private m_UpdateHash As Hashtable
	''' <summary>
	''' True until Load finds a row or Add or Update succeeds. Clear and Delete set it back to
	''' True.
	''' </summary>
	Private m_bIsNew As Boolean
	''' <summary>
	''' Nothing in this class reads m_bIsNew to choose between inserting and updating. Add and
	''' Update do what they are called for regardless, so the caller decides which one to use.
	''' </summary>
	Public ReadOnly Property IsNew() As Boolean Implements fenvibex.DataTools.IDatabaseObject.IsNew
		Get
			Return m_bIsNew
		End Get
	End Property
	''' <summary>
	''' This property will tell you if this item has unsaved changes.
	''' </summary>
	Public ReadOnly Property HasChanges() As Boolean Implements fenvibex.DataTools.IDatabaseObject.HasChanges
		Get
			' True as soon as any setter has recorded a value, even if that property was later
			' set back to what was loaded. Only Load, Update, Add and Clear empty the list.
			Return (m_UpdateHash.Count <> 0)
		End Get
	End Property
	''' <summary>
	''' Every statement this object runs goes through this client. The change list is created
	''' here, not at its declaration, and every setter and HasChanges depend on it. A new object
	''' has all counts at 0, ID 0 and IsNew True.
	''' </summary>
	Public Sub New(ByRef _oDataClient As fenvibex.DataTools.CDataClientBase)
		' Only the reference is kept, so this object and any other that was given the same client
		' share its state.
		m_oDataClient = _oDataClient
		m_UpdateHash = New Hashtable
		m_bIsNew = True
	End Sub
	''' <summary>
	''' Replaces all current values and pending changes with the row that has this ID. Returns
	''' True when the row is found. Database errors go on to the caller.
	''' </summary>
	Public Function Load(ByVal _ID As Integer) As Boolean Implements fenvibex.DataTools.IDatabaseObject.Load

		Dim SQLStatement As String
		' Starts as Nothing so the Finally block can tell whether ExecuteReader returned a reader
		' before anything failed.
		Dim rsData As IDataReader = Nothing

		' Returning False from here on needs no further code. If an exception escapes instead, the
		' caller receives no return value at all.
		Load = False

           ' If an exception is thrown partway through the row, the object keeps the columns read
           ' so far and the rest stay 0. m_UpdateHash then holds entries for the non-zero ones,
           ' and IsNew stays True because the lines that reset them never run.
           Try
               ' Clearing first means a column that is NULL keeps 0 rather than a value left from
               ' an earlier load. It also means a setter below sees a change only when the stored
               ' value is not zero.
               Clear()
               ' _ID is an Integer, so the concatenation gives only its digits. For example,
               ' Load(12) sends "SELECT * FROM [ConsumerOutcomes] WHERE ID = 12".
               SQLStatement = "SELECT * FROM [ConsumerOutcomes] WHERE ID = " & _ID
               rsData = m_oDataClient.ExecuteReader(SQLStatement)
               ' Only the first row is read. When no row has this ID, the object stays cleared,
               ' with ID 0, IsNew True and baseline hash 0, and False is returned.
               If rsData.Read Then
                   ' Read before any property, so handlers raised by the setters below already see
                   ' the loaded ID.
                   If Not IsDBNull(rsData("ID")) Then
                       ' ID has no setter, so the field is written directly. This also keeps ID
                       ' out of m_UpdateHash, so Update never puts it in the SET list.
                       m_iID = CInt(rsData("ID"))
                   End If
                   If Not IsDBNull(rsData("ReportID")) Then
                       ' Going through the properties rather than the fields means listeners
                       ' receive ReportIDChanged and the other Changed events while a record is
                       ' being loaded. This happens for each column whose value is not zero.
                       ReportID = CInt(rsData("ReportID"))
                   End If
                   ' Every block below follows one rule: a NULL column is skipped and keeps its 0,
                   ' and any other value goes through the property setter. For example, a row with
                   ' Accessibility_EnhancedGoods 4 raises Accessibility_EnhancedGoodsChanged once
                   ' and briefly puts ("Accessibility_EnhancedGoods", 4) into m_UpdateHash, which
                   ' is emptied after the last column.
                   If Not IsDBNull(rsData("Accessibility_EnhancedGoods")) Then
                       ' CInt accepts any numeric column type and rounds a fraction to the nearest
                       ' even integer, so 2.5 becomes 2. A value outside Integer range throws
                       ' OverflowException, which reaches the caller after the reader is closed.
                       Accessibility_EnhancedGoods = CInt(rsData("Accessibility_EnhancedGoods"))
                   End If
                   If Not IsDBNull(rsData("Accessibility_EnhancedHome")) Then
                       Accessibility_EnhancedHome = CInt(rsData("Accessibility_EnhancedHome"))
                   End If
                   If Not IsDBNull(rsData("Accessibility_Other")) Then
                       Accessibility_Other = CInt(rsData("Accessibility_Other"))
                   End If
                   ' These blocks run in declaration order. Nothing depends on that order except
                   ' handler timing: a handler fired here sees the Accessibility values already
                   ' set and every later count still 0.
                   If Not IsDBNull(rsData("AT_Aquired")) Then
                       AT_Aquired = CInt(rsData("AT_Aquired"))
                   End If
                   If Not IsDBNull(rsData("AT_Funds")) Then
                       AT_Funds = CInt(rsData("AT_Funds"))
                   End If
                   If Not IsDBNull(rsData("AT_Info")) Then
                       AT_Info = CInt(rsData("AT_Info"))
                   End If
                   If Not IsDBNull(rsData("AT_IncreasedUse")) Then
                       AT_IncreasedUse = CInt(rsData("AT_IncreasedUse"))
                   End If
                   If Not IsDBNull(rsData("AT_Repaired")) Then
                       AT_Repaired = CInt(rsData("AT_Repaired"))
                   End If
                   If Not IsDBNull(rsData("AT_Other")) Then
                       AT_Other = CInt(rsData("AT_Other"))
                   End If
                   If Not IsDBNull(rsData("Education_Aquired")) Then
                       Education_Aquired = CInt(rsData("Education_Aquired"))
                   End If
                   If Not IsDBNull(rsData("Education_CompletedTraining")) Then
                       Education_CompletedTraining = CInt(rsData("Education_CompletedTraining"))
                   End If
                   If Not IsDBNull(rsData("Education_EnrolledTraining")) Then
                       Education_EnrolledTraining = CInt(rsData("Education_EnrolledTraining"))
                   End If
                   If Not IsDBNull(rsData("Education_IncreasedILSkills")) Then
                       Education_IncreasedILSkills = CInt(rsData("Education_IncreasedILSkills"))
                   End If
                   If Not IsDBNull(rsData("Education_Other")) Then
                       Education_Other = CInt(rsData("Education_Other"))
                   End If
                   If Not IsDBNull(rsData("Employment_ImprovedJobStatus")) Then
                       Employment_ImprovedJobStatus = CInt(rsData("Employment_ImprovedJobStatus"))
                   End If
                   If Not IsDBNull(rsData("Employment_IncreasedKnowledge")) Then
                       Employment_IncreasedKnowledge = CInt(rsData("Employment_IncreasedKnowledge"))
                   End If
                   If Not IsDBNull(rsData("Employment_IncreasedWorkSearch")) Then
                       Employment_IncreasedWorkSearch = CInt(rsData("Employment_IncreasedWorkSearch"))
                   End If
                   If Not IsDBNull(rsData("Employment_Maintained")) Then
                       Employment_Maintained = CInt(rsData("Employment_Maintained"))
                   End If
                   If Not IsDBNull(rsData("Employment_Obtained")) Then
                       Employment_Obtained = CInt(rsData("Employment_Obtained"))
                   End If
                   If Not IsDBNull(rsData("Employment_ObtainedViaMedicaid")) Then
                       Employment_ObtainedViaMedicaid = CInt(rsData("Employment_ObtainedViaMedicaid"))
                   End If
                   If Not IsDBNull(rsData("Employment_ObtainedVolunteer")) Then
                       Employment_ObtainedVolunteer = CInt(rsData("Employment_ObtainedVolunteer"))
                   End If
                   If Not IsDBNull(rsData("Employment_Other")) Then
                       Employment_Other = CInt(rsData("Employment_Other"))
                   End If
                   If Not IsDBNull(rsData("HealthCare_AcquiredIns")) Then
                       HealthCare_AcquiredIns = CInt(rsData("HealthCare_AcquiredIns"))
                   End If
                   If Not IsDBNull(rsData("HealthCare_AcquiredHealthCare")) Then
                       HealthCare_AcquiredHealthCare = CInt(rsData("HealthCare_AcquiredHealthCare"))
                   End If
                   If Not IsDBNull(rsData("HealthCare_IncreaseKnowledgeHealthy")) Then
                       HealthCare_IncreaseKnowledgeHealthy = CInt(rsData("HealthCare_IncreaseKnowledgeHealthy"))
                   End If
                   If Not IsDBNull(rsData("HealthCare_Other")) Then
                       HealthCare_Other = CInt(rsData("HealthCare_Other"))
                   End If
                   If Not IsDBNull(rsData("Housing_AquiredHousing")) Then
                       Housing_AquiredHousing = CInt(rsData("Housing_AquiredHousing"))
                   End If
                   If Not IsDBNull(rsData("Housing_Financial")) Then
                       Housing_Financial = CInt(rsData("Housing_Financial"))
                   End If
                   If Not IsDBNull(rsData("Housing_IncreasedKnowledge")) Then
                       Housing_IncreasedKnowledge = CInt(rsData("Housing_IncreasedKnowledge"))
                   End If
                   If Not IsDBNull(rsData("Housing_SecuredCompliance")) Then
                       Housing_SecuredCompliance = CInt(rsData("Housing_SecuredCompliance"))
                   End If
                   If Not IsDBNull(rsData("Housing_Other")) Then
                       Housing_Other = CInt(rsData("Housing_Other"))
                   End If
                   If Not IsDBNull(rsData("OCS_SubMaintained")) Then
                       OCS_SubMaintained = CInt(rsData("OCS_SubMaintained"))
                   End If
                   If Not IsDBNull(rsData("OCS_UnSubMaintained")) Then
                       OCS_UnSubMaintained = CInt(rsData("OCS_UnSubMaintained"))
                   End If
                   If Not IsDBNull(rsData("OCS_SubMovedFromNursingHome")) Then
                       OCS_SubMovedFromNursingHome = CInt(rsData("OCS_SubMovedFromNursingHome"))
                   End If
                   If Not IsDBNull(rsData("OCS_UnSubMovedFromNursingHome")) Then
                       OCS_UnSubMovedFromNursingHome = CInt(rsData("OCS_UnSubMovedFromNursingHome"))
                   End If
                   If Not IsDBNull(rsData("OCS_SubMovedFromRestorative")) Then
                       OCS_SubMovedFromRestorative = CInt(rsData("OCS_SubMovedFromRestorative"))
                   End If
                   If Not IsDBNull(rsData("OCS_UnSubMovedFromRestorative")) Then
                       OCS_UnSubMovedFromRestorative = CInt(rsData("OCS_UnSubMovedFromRestorative"))
                   End If
                   If Not IsDBNull(rsData("OCS_SubMovedFromCorrective")) Then
                       OCS_SubMovedFromCorrective = CInt(rsData("OCS_SubMovedFromCorrective"))
                   End If
                   If Not IsDBNull(rsData("OCS_UnSubMovedFromCorrective")) Then
                       OCS_UnSubMovedFromCorrective = CInt(rsData("OCS_UnSubMovedFromCorrective"))
                   End If
                   If Not IsDBNull(rsData("REL_Other")) Then
                       REL_Other = CInt(rsData("REL_Other"))
                   End If
                   If Not IsDBNull(rsData("OCS_Prevented")) Then
                       OCS_Prevented = CInt(rsData("OCS_Prevented"))
                   End If
                   If Not IsDBNull(rsData("OCS_AquiredFinancial")) Then
                       OCS_AquiredFinancial = CInt(rsData("OCS_AquiredFinancial"))
                   End If
                   If Not IsDBNull(rsData("OCS_AquiredPA")) Then
                       OCS_AquiredPA = CInt(rsData("OCS_AquiredPA"))
                   End If
                   If Not IsDBNull(rsData("OCS_AquiredOther")) Then
                       OCS_AquiredOther = CInt(rsData("OCS_AquiredOther"))
                   End If
                   If Not IsDBNull(rsData("OCS_IncreasedAwareness")) Then
                       OCS_IncreasedAwareness = CInt(rsData("OCS_IncreasedAwareness"))
                   End If
                   If Not IsDBNull(rsData("OCS_Other")) Then
                       OCS_Other = CInt(rsData("OCS_Other"))
                   End If
                   If Not IsDBNull(rsData("Rec_KnowledgeAcquired")) Then
                       Rec_KnowledgeAcquired = CInt(rsData("Rec_KnowledgeAcquired"))
                   End If
                   If Not IsDBNull(rsData("Rec_AccessAcquired")) Then
                       Rec_AccessAcquired = CInt(rsData("Rec_AccessAcquired"))
                   End If
                   If Not IsDBNull(rsData("Rec_Other")) Then
                       Rec_Other = CInt(rsData("Rec_Other"))
                   End If
                   If Not IsDBNull(rsData("Transportation_AquiredAccess")) Then
                       Transportation_AquiredAccess = CInt(rsData("Transportation_AquiredAccess"))
                   End If
                   If Not IsDBNull(rsData("Transportation_AquiredFinances")) Then
                       Transportation_AquiredFinances = CInt(rsData("Transportation_AquiredFinances"))
                   End If
                   If Not IsDBNull(rsData("Transportation_AquiredKnowledge")) Then
                       Transportation_AquiredKnowledge = CInt(rsData("Transportation_AquiredKnowledge"))
                   End If
                   If Not IsDBNull(rsData("Transportation_AquiredSkills")) Then
                       Transportation_AquiredSkills = CInt(rsData("Transportation_AquiredSkills"))
                   End If
                   If Not IsDBNull(rsData("Transportation_Other")) Then
                       Transportation_Other = CInt(rsData("Transportation_Other"))
                   End If
                   If Not IsDBNull(rsData("Other_Total")) Then
                       Other_Total = CInt(rsData("Other_Total"))
                   End If

				' The setters used above add every non-zero column to m_UpdateHash and raise
				' its Changed event. Emptying the list here makes a freshly loaded object
				' report HasChanges = False.
				m_UpdateHash.Clear()
				' Taken only after every field has been set, so the baseline matches the row
				' exactly as read. Update compares a fresh copy's hash against this value.
				m_OriginalHashCode = Me.ToString().GetHashCode()
				' Set only on the found-row path. The not-found path keeps the True that Clear
				' set.
				m_bIsNew = False
				' Returning inside Try still runs the Finally block, so the reader is closed
				' before the caller sees True.
				Return True
			Else
				' Clear has already discarded whatever the object held. For example, calling
				' Load(99) on an object holding ID 12 leaves ID 0 and all counts 0 when no row 99
				' exists, rather than keeping record 12.
				Return False
			End If
		Catch ex As Exception
			' Passes the exception on to the caller. The Finally block below runs before control
			' leaves the method.
			Throw ex
		Finally
			' The reader is closed on every path, including when reading or converting a
			' column throws and the exception goes on to the caller.
			If (Not rsData Is Nothing) Then
				' Close runs only on a reader that is still open.
				If rsData.IsClosed = False Then
					rsData.Close()
				End If
				rsData = Nothing
			End If
		End Try

	End Function
	''' <summary>
	''' This text is the basis of change detection, because GetHashCode, Load, Update and Add
	''' all hash it. Every stored field needs a line here. A column left out would take no part
	''' in the concurrency check in Update. The first line is a constant label, so only the
	''' field values change the hash.
	''' </summary>
	Public Overrides Function ToString() As String Implements fenvibex.DataTools.IDatabaseObject.ToString
		' Each Append adds one "Name: value" line ending in Environment.NewLine, giving the label
		' followed by 57 lines. For a cleared object, every one of those lines ends in ": 0".
		Dim sb As New System.Text.StringBuilder("GARVADOR.Core::cMIConsumerOutcomes" & Environment.NewLine)
		' Putting ID in the text is what lets Update detect a deleted row. The fresh copy fails to
		' load, keeps "ID: 0" and no longer matches a baseline taken with, say, "ID: 12".
		sb.Append("ID: " & Me.ID & Environment.NewLine)
		' Reads go through the properties, whose getters only return the fields, so the text is
		' the same as reading the fields directly.
		sb.Append("ReportID: " & Me.ReportID & Environment.NewLine)
		sb.Append("Accessibility_EnhancedGoods: " & Me.Accessibility_EnhancedGoods & Environment.NewLine)
		sb.Append("Accessibility_EnhancedHome: " & Me.Accessibility_EnhancedHome & Environment.NewLine)
		sb.Append("Accessibility_Other: " & Me.Accessibility_Other & Environment.NewLine)
		sb.Append("AT_Aquired: " & Me.AT_Aquired & Environment.NewLine)
		' Each value sits between its own label and a line break, so moving a value from one field
		' to another still changes the text. For example, AT_Funds 3 with AT_Info 0 and AT_Funds 0
		' with AT_Info 3 give different text and different hashes.
		sb.Append("AT_Funds: " & Me.AT_Funds & Environment.NewLine)
		' Because Load turns both NULL and 0 into 0, this line reads the same for either. The
		' concurrency check in Update therefore cannot tell a row that went from NULL to 0 from
		' one that did not change.
		sb.Append("AT_Info: " & Me.AT_Info & Environment.NewLine)
		sb.Append("AT_IncreasedUse: " & Me.AT_IncreasedUse & Environment.NewLine)
		sb.Append("AT_Repaired: " & Me.AT_Repaired & Environment.NewLine)
		sb.Append("AT_Other: " & Me.AT_Other & Environment.NewLine)
		sb.Append("Education_Aquired: " & Me.Education_Aquired & Environment.NewLine)
		sb.Append("Education_CompletedTraining: " & Me.Education_CompletedTraining & Environment.NewLine)
		sb.Append("Education_EnrolledTraining: " & Me.Education_EnrolledTraining & Environment.NewLine)
		sb.Append("Education_IncreasedILSkills: " & Me.Education_IncreasedILSkills & Environment.NewLine)
		sb.Append("Education_Other: " & Me.Education_Other & Environment.NewLine)
		sb.Append("Employment_ImprovedJobStatus: " & Me.Employment_ImprovedJobStatus & Environment.NewLine)
		sb.Append("Employment_IncreasedKnowledge: " & Me.Employment_IncreasedKnowledge & Environment.NewLine)
		sb.Append("Employment_IncreasedWorkSearch: " & Me.Employment_IncreasedWorkSearch & Environment.NewLine)
		sb.Append("Employment_Maintained: " & Me.Employment_Maintained & Environment.NewLine)
		sb.Append("Employment_Obtained: " & Me.Employment_Obtained & Environment.NewLine)
		sb.Append("Employment_ObtainedViaMedicaid: " & Me.Employment_ObtainedViaMedicaid & Environment.NewLine)
		sb.Append("Employment_ObtainedVolunteer: " & Me.Employment_ObtainedVolunteer & Environment.NewLine)
		sb.Append("Employment_Other: " & Me.Employment_Other & Environment.NewLine)
		sb.Append("HealthCare_AcquiredIns: " & Me.HealthCare_AcquiredIns & Environment.NewLine)
		sb.Append("HealthCare_AcquiredHealthCare: " & Me.HealthCare_AcquiredHealthCare & Environment.NewLine)
		sb.Append("HealthCare_IncreaseKnowledgeHealthy: " & Me.HealthCare_IncreaseKnowledgeHealthy & Environment.NewLine)
		sb.Append("HealthCare_Other: " & Me.HealthCare_Other & Environment.NewLine)
		sb.Append("Housing_AquiredHousing: " & Me.Housing_AquiredHousing & Environment.NewLine)
		sb.Append("Housing_Financial: " & Me.Housing_Financial & Environment.NewLine)
		sb.Append("Housing_IncreasedKnowledge: " & Me.Housing_IncreasedKnowledge & Environment.NewLine)
		sb.Append("Housing_SecuredCompliance: " & Me.Housing_SecuredCompliance & Environment.NewLine)
		sb.Append("Housing_Other: " & Me.Housing_Other & Environment.NewLine)
		sb.Append("OCS_SubMaintained: " & Me.OCS_SubMaintained & Environment.NewLine)
		sb.Append("OCS_UnSubMaintained: " & Me.OCS_UnSubMaintained & Environment.NewLine)
		sb.Append("OCS_SubMovedFromNursingHome: " & Me.OCS_SubMovedFromNursingHome & Environment.NewLine)
		sb.Append("OCS_UnSubMovedFromNursingHome: " & Me.OCS_UnSubMovedFromNursingHome & Environment.NewLine)
		sb.Append("OCS_SubMovedFromRestorative: " & Me.OCS_SubMovedFromRestorative & Environment.NewLine)
		sb.Append("OCS_UnSubMovedFromRestorative: " & Me.OCS_UnSubMovedFromRestorative & Environment.NewLine)
		sb.Append("OCS_SubMovedFromCorrective: " & Me.OCS_SubMovedFromCorrective & Environment.NewLine)
		sb.Append("OCS_UnSubMovedFromCorrective: " & Me.OCS_UnSubMovedFromCorrective & Environment.NewLine)
		sb.Append("REL_Other: " & Me.REL_Other & Environment.NewLine)
		sb.Append("OCS_Prevented: " & Me.OCS_Prevented & Environment.NewLine)
		sb.Append("OCS_AquiredFinancial: " & Me.OCS_AquiredFinancial & Environment.NewLine)
		sb.Append("OCS_AquiredPA: " & Me.OCS_AquiredPA & Environment.NewLine)
		sb.Append("OCS_AquiredOther: " & Me.OCS_AquiredOther & Environment.NewLine)
		sb.Append("OCS_IncreasedAwareness: " & Me.OCS_IncreasedAwareness & Environment.NewLine)
		sb.Append("OCS_Other: " & Me.OCS_Other & Environment.NewLine)
		sb.Append("Rec_KnowledgeAcquired: " & Me.Rec_KnowledgeAcquired & Environment.NewLine)
		sb.Append("Rec_AccessAcquired: " & Me.Rec_AccessAcquired & Environment.NewLine)
		sb.Append("Rec_Other: " & Me.Rec_Other & Environment.NewLine)
		sb.Append("Transportation_AquiredAccess: " & Me.Transportation_AquiredAccess & Environment.NewLine)
		sb.Append("Transportation_AquiredFinances: " & Me.Transportation_AquiredFinances & Environment.NewLine)
		sb.Append("Transportation_AquiredKnowledge: " & Me.Transportation_AquiredKnowledge & Environment.NewLine)
		sb.Append("Transportation_AquiredSkills: " & Me.Transportation_AquiredSkills & Environment.NewLine)
		sb.Append("Transportation_Other: " & Me.Transportation_Other & Environment.NewLine)
		sb.Append("Other_Total: " & Me.Other_Total & Environment.NewLine)
		' The text is built fresh on each call, so every GetHashCode call costs one pass over all
		' fields. The resulting hash is only ever compared within the running process, never
		' stored outside this object.
		Return sb.ToString
	End Function
	''' <summary>
	''' Resets every field to zero and empties the change list without raising any Changed
	''' event, since the fields are written directly. Afterwards the object is new again, with
	''' ID 0 and baseline hash 0.
	''' </summary>
	Public Sub Clear() Implements fenvibex.DataTools.IDatabaseObject.Clear
		' Clear out the changed values for this item.
		If (m_UpdateHash.Count > 0) Then
			' Emptying the list makes HasChanges False afterwards, so an Update right after Clear
			' sends nothing and returns False.
			m_UpdateHash.Clear()
		End If
		' Zero marks that there is no baseline. Load and Add replace it with the hash of real
		' values.
		m_OriginalHashCode = 0
		' Nothing assigned to an Integer gives 0, the same value as the initial value in the
		' declarations.
		m_iID = Nothing
		' Fields are assigned directly, not through the setters. The setters would put a zero
		' entry for each changed column back into the m_UpdateHash that was just emptied.
		Me.m_iReportID = Nothing
           Me.m_iAccessibility_EnhancedGoods = Nothing
           Me.m_iAccessibility_EnhancedHome = Nothing
           Me.m_iAccessibility_Other = Nothing
           Me.m_iAT_Aquired = Nothing
           Me.m_iAT_Funds = Nothing
           Me.m_iAT_Info = Nothing
           Me.m_iAT_IncreasedUse = Nothing
           Me.m_iAT_Repaired = Nothing
           Me.m_iAT_Other = Nothing
           Me.m_iEducation_Aquired = Nothing
           Me.m_iEducation_CompletedTraining = Nothing
           Me.m_iEducation_EnrolledTraining = Nothing
           Me.m_iEducation_IncreasedILSkills = Nothing
           Me.m_iEducation_Other = Nothing
           Me.m_iEmployment_ImprovedJobStatus = Nothing
           Me.m_iEmployment_IncreasedKnowledge = Nothing
           Me.m_iEmployment_IncreasedWorkSearch = Nothing
           Me.m_iEmployment_Maintained = Nothing
           Me.m_iEmployment_Obtained = Nothing
           Me.m_iEmployment_ObtainedViaMedicaid = Nothing
           Me.m_iEmployment_ObtainedVolunteer = Nothing
           Me.m_iEmployment_Other = Nothing
           Me.m_iHealthCare_AcquiredIns = Nothing
           Me.m_iHealthCare_AcquiredHealthCare = Nothing
           Me.m_iHealthCare_IncreaseKnowledgeHealthy = Nothing
           Me.m_iHealthCare_Other = Nothing
           Me.m_iHousing_AquiredHousing = Nothing
           Me.m_iHousing_Financial = Nothing
           Me.m_iHousing_IncreasedKnowledge = Nothing
           Me.m_iHousing_SecuredCompliance = Nothing
           Me.m_iHousing_Other = Nothing
           Me.m_iOCS_SubMaintained = Nothing
           Me.m_iOCS_UnSubMaintained = Nothing
           Me.m_iOCS_SubMovedFromNursingHome = Nothing
           Me.m_iOCS_UnSubMovedFromNursingHome = Nothing
           Me.m_iOCS_SubMovedFromRestorative = Nothing
           Me.m_iOCS_UnSubMovedFromRestorative = Nothing
           Me.m_iOCS_SubMovedFromCorrective = Nothing
           Me.m_iOCS_UnSubMovedFromCorrective = Nothing
           Me.m_iREL_Other = Nothing
           Me.m_iOCS_Prevented = Nothing
           Me.m_iOCS_AquiredFinancial = Nothing
           Me.m_iOCS_AquiredPA = Nothing
           Me.m_iOCS_AquiredOther = Nothing
           Me.m_iOCS_IncreasedAwareness = Nothing
           Me.m_iOCS_Other = Nothing
           Me.m_iRec_KnowledgeAcquired = Nothing
           Me.m_iRec_AccessAcquired = Nothing
           Me.m_iRec_Other = Nothing
           Me.m_iTransportation_AquiredAccess = Nothing
           Me.m_iTransportation_AquiredFinances = Nothing
           Me.m_iTransportation_AquiredKnowledge = Nothing
           Me.m_iTransportation_AquiredSkills = Nothing
           Me.m_iTransportation_Other = Nothing
           ' Any new field also needs a line here. A field left out would keep its old value
           ' across Load and ReLoad, because Load assigns only the columns that are not NULL.
           Me.m_iOther_Total = Nothing
		' Makes IsNew True even when the row still exists in the table. Only a Load that finds the
		' row, a successful Add or an Update that runs sets it back to False.
		m_bIsNew = True
	End Sub

	''' <summary>
	''' Writes only the changed columns. With CheckForDifferences True, the default, the row is
	''' re-read first, and UnderlyingDataHasChangedException is thrown if it no longer matches
	''' what was loaded or last saved. Passing False skips that read and writes the changed
	''' columns regardless.
	''' </summary>
	Public Function Update(Optional ByVal CheckForDifferences As Boolean = True) As Boolean Implements fenvibex.DataTools.IDatabaseObject.Update

		Dim SQLStatement As String
		' Stays False, and nothing is sent to the database, when there are no pending changes.
		Update = False
		' Check if this item has been changed.
		If HasChanges = True Then
			Dim temp As clsMIConsumerOutcomes
			' Check to see if the data has been updated since the last time this item was Loaded.
			If (CheckForDifferences = True) Then
				' A separate instance is used so that the fresh read does not overwrite this
				' object's unsaved values. It shares the same data client.
				temp = New clsMIConsumerOutcomes(m_oDataClient)
				' The Boolean result is not looked at. If the row has been deleted, the copy stays
				' cleared, its text starts with "ID: 0" instead of this object's ID, the hashes
				' differ, and the exception below is thrown. The copy's own Load also raises its
				' Changed events, but nothing is subscribed to them.
				temp.Load(ID)
				' The copy's text is built by the same ToString as m_OriginalHashCode, so any
				' column another user changed since this object was loaded or saved makes the
				' two hashes differ, and the update is refused. For example, if ID 12 was
				' loaded with AT_Funds 3, the baseline text holds "AT_Funds: 3". If someone
				' else has since stored 4, the fresh copy's text holds "AT_Funds: 4" and the
				' hashes no longer match.
				If (temp.GetHashCode <> m_OriginalHashCode) Then
					' Thrown before any SQL is sent, so the row and m_UpdateHash are both left
					' as they were. ReLoad discards the local changes and picks up the other
					' user's values.
					Throw New fenvibex.DataTools.UnderlyingDataHasChangedException
				End If
			End If
			' Update the item.
			Try
				Dim enumHash As IDictionaryEnumerator
				' m_UpdateHash holds only the properties whose value changed, so the UPDATE
				' touches only those columns. The other columns keep whatever is in the row,
				' including changes another user made when the check above was skipped.
				' Hashtable order is not defined, which does no harm because the order of SET
				' assignments does not matter.
				enumHash = m_UpdateHash.GetEnumerator

				' For example, with the single pending entry ("OCS_Prevented", 2) on ID 12, the
				' finished statement is "UPDATE [ConsumerOutcomes] SET OCS_Prevented = 2 WHERE
				' ID=12".
				SQLStatement = "UPDATE [ConsumerOutcomes] SET "
				' Each pass appends one "Column = value, " pair, and the loop ends when MoveNext
				' returns False after the last entry.
				Do While (enumHash.MoveNext)
					' Every value this class puts into m_UpdateHash is an Integer, so this
					' branch is always taken here. The date and string branches below never
					' run for this record.
					If (IsNumeric(enumHash.Value) = True) Then
						' The key is used verbatim as the column name. The value is the
						' Integer written without quotes, for example "AT_Funds = 3, ".
						SQLStatement = SQLStatement & enumHash.Key & " = " & enumHash.Value & ", "
					ElseIf (IsDate(enumHash.Value)) Then
						If (enumHash.Value = Nothing) OrElse (enumHash.Value = Date.MinValue) Then
							SQLStatement &= enumHash.Key & " = null, "
						Else
							SQLStatement &= enumHash.Key & " = " & m_oDataClient.FormatDate(enumHash.Value) & ", "
						End If
					ElseIf ((enumHash.Key = "Notes") AndAlso (enumHash.Value = "")) OrElse (TryCast(enumHash.Value, String) = String.Empty) Then
						SQLStatement &= enumHash.Key & " = null, "
					Else
						SQLStatement = SQLStatement & enumHash.Key & " = " & fenvibex.DataTools.CDataClientBase.Quote(enumHash.Value) & ", "
					End If
				Loop
				' Drops the ", " after the last assignment. For example, entries AT_Funds = 3
				' and AT_Info = 5 give "UPDATE [ConsumerOutcomes] SET AT_Funds = 3, AT_Info =
				' 5", with the two in either order. HasChanges guarantees at least one entry,
				' so there is always a ", " to remove.
				SQLStatement = SQLStatement.Remove(SQLStatement.Length - 2, 2)
				' Only the row with this object's ID is updated.
				SQLStatement &= " WHERE ID=" & Me.m_iID
				' The number of rows affected is not read. When no row has this ID, for example
				' after Delete with the check skipped, nothing is written, yet the method still
				' goes on to return True.
				m_oDataClient.ExecuteNonQuery(SQLStatement)

				' Emptied only after ExecuteNonQuery returns. If the statement throws, the
				' pending changes stay in m_UpdateHash and the call can be repeated.
				m_UpdateHash.Clear()
				' Refreshes the baseline from the values just written, so the next Update
				' compares against them rather than against the values first loaded.
				m_OriginalHashCode = Me.ToString().GetHashCode()
				' Reaching this line means the UPDATE ran against m_iID, so the object is marked
				' as stored whatever IsNew was before, including after Delete.
				m_bIsNew = False
				Update = True
			Catch ex As Exception
				' Passes the statement's exception on, so the caller sees the exception instead of
				' a False result.
				Throw ex
			End Try

		End If

	End Function
	''' <summary>
	''' Removes the row with this ID. Field values and any pending entries in m_UpdateHash are
	''' kept, and IsNew becomes True while m_iID still holds the deleted row's ID.
	''' </summary>
	Public Function Delete() As Boolean Implements fenvibex.DataTools.IDatabaseObject.Delete

		Dim SQLStatement As String
		' Stays False only when the statement throws, and then the exception reaches the caller. A
		' caller therefore gets either True or an exception.
		Delete = False
		Try
			' For example, ID 12 gives "DELETE FROM [ConsumerOutcomes] WHERE ID = 12". An object
			' that was never loaded or added sends WHERE ID = 0.
			SQLStatement = "DELETE FROM [ConsumerOutcomes] WHERE ID = " & m_iID
			' The affected-row count is not used, so True is returned even when no row had
			' this ID.
			m_oDataClient.ExecuteNonQuery(SQLStatement)
			' The field values are kept, so calling Add afterwards inserts them as a new row and
			' replaces m_iID with the new ID.
			m_bIsNew = True
			Delete = True
		Catch ex As Exception
			Throw ex
		End Try

	End Function
	''' <summary>
	''' Inserts a new row from the current field values, then sets ID, IsNew and the baseline
	''' hash so that the object behaves as if it had just been loaded.
	''' </summary>
	Public Function Add() As Boolean Implements fenvibex.DataTools.IDatabaseObject.Add

		Dim SQLStatement As String
		' As in Delete, the caller gets either True or an exception, because False is only left in
		' place when the insert throws.
		Add = False

		' Nothing before this checks IsNew or ID. Calling Add on a loaded object inserts a second
		' row holding the same values and then points this object at the new row.
		Try

               ' ID is not in the column list. Its value is read back after the insert. Every
               ' other column is written from the current fields, whether or not it appears in
               ' m_UpdateHash.
               SQLStatement = "INSERT INTO [ConsumerOutcomes] (ReportID, Accessibility_EnhancedGoods, Accessibility_EnhancedHome, Accessibility_Other, AT_Aquired, AT_Funds, AT_Info, AT_IncreasedUse, AT_Repaired, AT_Other, Education_Aquired, Education_CompletedTraining, Education_EnrolledTraining, Education_IncreasedILSkills, Education_Other, Employment_ImprovedJobStatus, Employment_IncreasedKnowledge, Employment_IncreasedWorkSearch, Employment_Maintained, Employment_Obtained, Employment_ObtainedViaMedicaid, Employment_ObtainedVolunteer, Employment_Other, HealthCare_AcquiredIns, HealthCare_AcquiredHealthCare, HealthCare_IncreaseKnowledgeHealthy, HealthCare_Other, Housing_AquiredHousing, Housing_Financial, Housing_IncreasedKnowledge, Housing_SecuredCompliance, Housing_Other, OCS_SubMaintained, OCS_UnSubMaintained, OCS_SubMovedFromNursingHome, OCS_UnSubMovedFromNursingHome, OCS_SubMovedFromRestorative, OCS_UnSubMovedFromRestorative, OCS_SubMovedFromCorrective, OCS_UnSubMovedFromCorrective, REL_Other, OCS_Prevented, OCS_AquiredFinancial, OCS_AquiredPA, OCS_AquiredOther, OCS_IncreasedAwareness, OCS_Other, Rec_KnowledgeAcquired, Rec_AccessAcquired, Rec_Other, Transportation_AquiredAccess, Transportation_AquiredFinances, Transportation_AquiredKnowledge, Transportation_AquiredSkills, Transportation_Other, Other_Total, "
               ' Strips the ", " after Other_Total so the column list closes cleanly before ")
               ' VALUES (".
               SQLStatement = SQLStatement.Remove(SQLStatement.Length - 2, 2)
               ' A count of zero is written as Null, not 0. Load skips NULL columns and leaves
               ' them at the 0 set by Clear, so a zero still reads back as 0. The values must
               ' stay in the same order as the column list above. For example, ReportID 7 and
               ' AT_Funds 3, with all else 0, gives "VALUES (7, Null, Null, Null, Null, 3, Null,
               ' ..." because AT_Funds is the sixth column.
               SQLStatement &= ") VALUES (" _
               & IIf(m_iReportID <> 0, m_iReportID, "Null") & ", " _
               & IIf(m_iAccessibility_EnhancedGoods <> 0, m_iAccessibility_EnhancedGoods, "Null") & ", " _
               & IIf(m_iAccessibility_EnhancedHome <> 0, m_iAccessibility_EnhancedHome, "Null") & ", " _
               & IIf(m_iAccessibility_Other <> 0, m_iAccessibility_Other, "Null") & ", " _
               & IIf(m_iAT_Aquired <> 0, m_iAT_Aquired, "Null") & ", " _
               & IIf(m_iAT_Funds <> 0, m_iAT_Funds, "Null") & ", " _
               & IIf(m_iAT_Info <> 0, m_iAT_Info, "Null") & ", " _
               & IIf(m_iAT_IncreasedUse <> 0, m_iAT_IncreasedUse, "Null") & ", " _
               & IIf(m_iAT_Repaired <> 0, m_iAT_Repaired, "Null") & ", " _
               & IIf(m_iAT_Other <> 0, m_iAT_Other, "Null") & ", " _
               & IIf(m_iEducation_Aquired <> 0, m_iEducation_Aquired, "Null") & ", " _
               & IIf(m_iEducation_CompletedTraining <> 0, m_iEducation_CompletedTraining, "Null") & ", " _
               & IIf(m_iEducation_EnrolledTraining <> 0, m_iEducation_EnrolledTraining, "Null") & ", " _
               & IIf(m_iEducation_IncreasedILSkills <> 0, m_iEducation_IncreasedILSkills, "Null") & ", " _
               & IIf(m_iEducation_Other <> 0, m_iEducation_Other, "Null") & ", " _
               & IIf(m_iEmployment_ImprovedJobStatus <> 0, m_iEmployment_ImprovedJobStatus, "Null") & ", " _
               & IIf(m_iEmployment_IncreasedKnowledge <> 0, m_iEmployment_IncreasedKnowledge, "Null") & ", " _
               & IIf(m_iEmployment_IncreasedWorkSearch <> 0, m_iEmployment_IncreasedWorkSearch, "Null") & ", " _
               & IIf(m_iEmployment_Maintained <> 0, m_iEmployment_Maintained, "Null") & ", " _
               & IIf(m_iEmployment_Obtained <> 0, m_iEmployment_Obtained, "Null") & ", " _
               & IIf(m_iEmployment_ObtainedViaMedicaid <> 0, m_iEmployment_ObtainedViaMedicaid, "Null") & ", " _
               & IIf(m_iEmployment_ObtainedVolunteer <> 0, m_iEmployment_ObtainedVolunteer, "Null") & ", " _
               & IIf(m_iEmployment_Other <> 0, m_iEmployment_Other, "Null") & ", " _
               & IIf(m_iHealthCare_AcquiredIns <> 0, m_iHealthCare_AcquiredIns, "Null") & ", " _
               & IIf(m_iHealthCare_AcquiredHealthCare <> 0, m_iHealthCare_AcquiredHealthCare, "Null") & ", " _
               & IIf(m_iHealthCare_IncreaseKnowledgeHealthy <> 0, m_iHealthCare_IncreaseKnowledgeHealthy, "Null") & ", " _
               & IIf(m_iHealthCare_Other <> 0, m_iHealthCare_Other, "Null") & ", " _
               & IIf(m_iHousing_AquiredHousing <> 0, m_iHousing_AquiredHousing, "Null") & ", " _
               & IIf(m_iHousing_Financial <> 0, m_iHousing_Financial, "Null") & ", " _
               & IIf(m_iHousing_IncreasedKnowledge <> 0, m_iHousing_IncreasedKnowledge, "Null") & ", " _
               & IIf(m_iHousing_SecuredCompliance <> 0, m_iHousing_SecuredCompliance, "Null") & ", " _
               & IIf(m_iHousing_Other <> 0, m_iHousing_Other, "Null") & ", " _
               & IIf(m_iOCS_SubMaintained <> 0, m_iOCS_SubMaintained, "Null") & ", " _
               & IIf(m_iOCS_UnSubMaintained <> 0, m_iOCS_UnSubMaintained, "Null") & ", " _
               & IIf(m_iOCS_SubMovedFromNursingHome <> 0, m_iOCS_SubMovedFromNursingHome, "Null") & ", " _
               & IIf(m_iOCS_UnSubMovedFromNursingHome <> 0, m_iOCS_UnSubMovedFromNursingHome, "Null") & ", " _
               & IIf(m_iOCS_SubMovedFromRestorative <> 0, m_iOCS_SubMovedFromRestorative, "Null") & ", " _
               & IIf(m_iOCS_UnSubMovedFromRestorative <> 0, m_iOCS_UnSubMovedFromRestorative, "Null") & ", " _
               & IIf(m_iOCS_SubMovedFromCorrective <> 0, m_iOCS_SubMovedFromCorrective, "Null") & ", " _
               & IIf(m_iOCS_UnSubMovedFromCorrective <> 0, m_iOCS_UnSubMovedFromCorrective, "Null") & ", " _
               & IIf(m_iREL_Other <> 0, m_iREL_Other, "Null") & ", " _
               & IIf(m_iOCS_Prevented <> 0, m_iOCS_Prevented, "Null") & ", " _
               & IIf(m_iOCS_AquiredFinancial <> 0, m_iOCS_AquiredFinancial, "Null") & ", " _
               & IIf(m_iOCS_AquiredPA <> 0, m_iOCS_AquiredPA, "Null") & ", " _
               & IIf(m_iOCS_AquiredOther <> 0, m_iOCS_AquiredOther, "Null") & ", " _
               & IIf(m_iOCS_IncreasedAwareness <> 0, m_iOCS_IncreasedAwareness, "Null") & ", " _
               & IIf(m_iOCS_Other <> 0, m_iOCS_Other, "Null") & ", " _
               & IIf(m_iRec_KnowledgeAcquired <> 0, m_iRec_KnowledgeAcquired, "Null") & ", " _
               & IIf(m_iRec_AccessAcquired <> 0, m_iRec_AccessAcquired, "Null") & ", " _
               & IIf(m_iRec_Other <> 0, m_iRec_Other, "Null") & ", " _
               & IIf(m_iTransportation_AquiredAccess <> 0, m_iTransportation_AquiredAccess, "Null") & ", " _
               & IIf(m_iTransportation_AquiredFinances <> 0, m_iTransportation_AquiredFinances, "Null") & ", " _
               & IIf(m_iTransportation_AquiredKnowledge <> 0, m_iTransportation_AquiredKnowledge, "Null") & ", " _
               & IIf(m_iTransportation_AquiredSkills <> 0, m_iTransportation_AquiredSkills, "Null") & ", " _
               & IIf(m_iTransportation_Other <> 0, m_iTransportation_Other, "Null") & ", " _
               & IIf(m_iOther_Total <> 0, m_iOther_Total, "Null") & ", " _
               & ""
               ' The last value is followed by ", " and an empty string, so removing two
               ' characters drops that separator before the closing parenthesis.
               SQLStatement = SQLStatement.Remove(SQLStatement.Length - 2, 2)
               ' Completes the VALUES list. The statement now holds 56 column names and 56 values,
               ' matched by position.
               SQLStatement &= ")"
			' Reads the ID of the row just inserted back with the insert, so another client's
			' new row is never taken for it. CInt converts the scalar that is returned.
			m_iID = CInt(m_oDataClient.ExecuteInsert(SQLStatement))

			' Reached only after the insert returns and CInt succeeds. If either throws, IsNew
			' keeps its old value and m_iID is not reassigned.
			m_bIsNew = False
			' The insert wrote every field, so any entries recorded before Add are already in
			' the row and are discarded here.
			m_UpdateHash.Clear()
			' Same as in Load: after a successful insert the object counts as unchanged, and a
			' later Update compares against this hash.
			m_OriginalHashCode = Me.ToString.GetHashCode
			Add = True
		Catch ex As Exception
			' Passes a failed insert's exception on. m_UpdateHash and the baseline hash are left
			' as they were, because the lines that reset them have not run.
			Throw ex
		End Try

	End Function

End Class
