''' <summary>The page methods that the page's script calls</summary>
Public Class PageMethodTests

    ''' <summary>
    ''' LoadAjax takes the look-up type and filter in paramData and returns markup whose links call
    ''' the page's Insert functions with name and code.
    ''' </summary>
    Private Shared Function Lookup(s As Site, type As String, filter As String) As String
        Return s.CallMethod("LoadAjax", New With {.paramData = New Dictionary(Of String, String) From {{"Type", type}, {"sFilter", filter}}})
    End Function

    <Fact>
    Public Sub LookupsListTheMatchingItemsForTheirInsertFunctions()
        Dim s As Site = Site.SignIn()
        ' "ct" must match the CT tests and no X-RAY test.
        Dim tests As String = Lookup(s, "Test", "ct")
        Assert.Contains("InsertProc('CT ABDOMEN','P2');", tests)
        Assert.Contains("InsertProc('CT CHEST','P1');", tests)
        Assert.DoesNotContain("X-RAY", tests)
        ' A filter that matches nothing gives the "No Data Found" text.
        Assert.Contains("No Data Found", Lookup(s, "Test", "zzz"))
        Assert.Contains("InsertProGroup('X-RAY','G3');", Lookup(s, "Progroup", "ray"))
        Dim categories As String = Lookup(s, "ProCategory", "")
        Assert.Contains("InsertProCategory('EMERGENCY','C2');", categories)
        Assert.DoesNotContain("LAB ROUTINE", categories) ' radiology categories only
        Assert.Contains("InsertDoctor('DR. ANIL MENON','D1');", Lookup(s, "ReferDr", "anil"))
        Assert.Contains("No Data Found", Lookup(s, "ReferDr", "retired")) ' inactive doctors are left out
        Assert.Contains("InsertDoctor('DR. JOSE D\u0027SOUZA','D4');", Lookup(s, "ReferDr", "souza")) ' a quote in a name ends no script string
        Dim radiologists As String = Lookup(s, "Radiologist", "")
        Assert.Contains("InsertRadiolgist('DR. RAVI SHANKAR','R1');", radiologists)
        Assert.Contains("InsertRadiolgist('DR. SARA JOHN','R2');", radiologists)
        Assert.DoesNotContain("R3", radiologists) ' linked to the other user
        Assert.Contains("InsertRadiolgyTagSearch('FOLLOWUP');", Lookup(s, "RadiologyTagSearch", "follow"))
        s.CallMethod("saveTagRadiology", New With {.bmcslno = "6", .bmccnt = "1", .pdcode = "P9", .tagname = "FOLLOWUP", .subtaglist = ""}) ' a study of a group that the list leaves out
        ' Splitting on the call and taking one less than the number of parts counts its
        ' occurrences. FOLLOWUP is now on two studies but is listed once.
        Assert.Equal(1, Split(Lookup(s, "RadiologyTag", "follow"), "InsertRadiolgyTag('FOLLOWUP')").Length - 1) ' each name once
    End Sub

    ''' <summary>
    ''' RadiologistDetails holds entries ending in "~", with the radiologist code after the first
    ''' comma: ",R1~,R2~" chooses R1 and R2.
    ''' </summary>
    Private Shared Function Assign(s As Site, radiologists As String, bmcslno As String, bmccnt As String, pdcode As String) As String
        Return s.CallMethod("AssignStudy", New With {.paramData = New Dictionary(Of String, String) From {{"RadiologistDetails", radiologists}},
                                                    .docode = "1", .bmcslno = bmcslno, .bmccnt = bmccnt, .pdcode = pdcode})
    End Function

    <Fact>
    Public Sub AssignReplacesTheRadiologistsOfTheStudyAndOfTheStudiesLinkedToIt()
        Dim s As Site = Site.SignIn()
        ' Assigning study 1/1/P1 also reaches the study linked to it, so the search by assigned
        ' doctor shows two ARUN KUMAR rows.
        Assert.Equal("Success", Assign(s, ",R2,DR. SARA JOHN~", "1", "1", "P1"))
        Assert.Equal({"ARUN KUMAR", "ARUN KUMAR"}, s.Click("btnSearch", {"txtAssignedDr", "DR. SARA JOHN"}, {"hdnAssihnedDr", "R2"}))
        Assert.Contains("DR. SARA JOHN", s.Html)
        ' With the assigned-doctor filter cleared and chkAssigned left unchecked, the assigned
        ' studies drop out of the list.
        Assert.DoesNotContain("ARUN KUMAR", s.Click("btnSearch", {"txtAssignedDr", ""}, {"chkAssigned", Nothing}))
        Assert.Contains("ARUN KUMAR", s.Click("btnSearch", {"chkAssigned", "on"}, {"chkUnAssigned", Nothing}))
        ' the ticked rows, each with its linked studies: assigning again replaces the radiologists
        Assert.Equal("Success", Assign(s, ",R1~,R2~", "1,2", "1,1", "P1,P3"))
        Assert.Equal({"ARUN KUMAR", "ARUN KUMAR", "BINDU MATHEW", "CHACKO VARGHESE"}, s.Click("btnSearch", {"txtAssignedDr", "DR. RAVI SHANKAR"}, {"hdnAssihnedDr", "R1"}))
        Assert.Equal({"ARUN KUMAR", "ARUN KUMAR", "BINDU MATHEW"}, s.Click("btnSearch", {"hdnAssihnedDr", "R2"}))
        Assert.Equal("Success", Assign(s, ",R1~", "1,2", "1,1", "P1,P3"))
        ' Assigning R1 alone replaces R2 on the same studies, so none remains under R2.
        Assert.Empty(s.Click("btnSearch", {"hdnAssihnedDr", "R2"}))
        ' none chosen: the studies are unassigned again
        Assert.Equal("Success", Assign(s, "", "1,2", "1,1", "P1,P3"))
        ' Study 99 matches no billdetl row, so every statement changes 0 rows and the page answers
        ' "Failure".
        Assert.Equal("Failure", Assign(s, ",R1~", "99", "1", "P1"))
        Assert.Equal({"ARUN KUMAR", "ARUN KUMAR", "BINDU MATHEW"}, s.Click("btnSearch", {"txtAssignedDr", ""}, {"chkAssigned", Nothing}, {"chkUnAssigned", "on"}, {"cmdStatus", "ALL"}).Where(Function(r) r <> "DEVI NAIR"))
    End Sub

    <Fact>
    Public Sub TagsHaveTheirSubTagsUnderThemAndOnlyTheirOwnerDeletesThem()
        Dim s As Site = Site.SignIn()
        Dim study = New With {.bmcslno = "4", .bmccnt = "1", .pdcode = "P5"}
        ' The trailing 0 in each sub-tag entry puts FRACTURE and OLD INJURY under the REVIEW tag
        ' saved in the same call.
        Assert.Equal("Success", s.CallMethod("saveTagRadiology", New With {study.bmcslno, study.bmccnt, study.pdcode, .tagname = "REVIEW", .subtaglist = ",FRACTURE,0~,OLD INJURY,0~"}))
        Dim table As String = s.CallMethod("LoadTag", study)
        ' The tag number is taken from the data-trno attribute of the returned table, for use in
        ' later calls.
        Dim tagNo As String = Text.RegularExpressions.Regex.Match(table, "data-trno='(\d+)'").Groups(1).Value
        Assert.Matches("REVIEW</td>(.|\n)*\(1\) FRACTURE</td>(.|\n)*\(2\) OLD INJURY</td>", table)
        ' The signed-in user saved the tag, so a delete button carries its number.
        Assert.Contains("class='btnDelete NewButton' data-code='" & tagNo & "'", table)
        ' With no tag name, the sub-tag names the existing tag's number and becomes its third
        ' sub-tag.
        Assert.Equal("Success", s.CallMethod("saveTagRadiology", New With {study.bmcslno, study.bmccnt, study.pdcode, .tagname = "", .subtaglist = ",HEALED," & tagNo & "~"}))
        Assert.Contains("(3) HEALED", s.CallMethod("LoadTag", study))
        ' The search by tag text finds the patient of the tagged study.
        Assert.Equal({"DEVI NAIR"}, s.Click("btnSearch", {"txtTagSearch", "review"}))
        ' names are shown as text: the markup in them is not run, and a quote ends no attribute
        Dim lab = New With {.bmcslno = "6", .bmccnt = "1", .pdcode = "P9"}
        Assert.Equal("Success", s.CallMethod("saveTagRadiology", New With {lab.bmcslno, lab.bmccnt, lab.pdcode, .tagname = "<b>LOUD</b>", .subtaglist = ",SAY ""HI"",0~"}))
        Assert.Matches("&lt;b&gt;LOUD&lt;/b&gt;</td>(.|\n)*\(1\) SAY &quot;HI&quot;</td>", s.CallMethod("LoadTag", lab))
        Assert.Contains("InsertRadiolgyTag('SAY \&quot;HI\&quot;');""><span style='color:red'>say</span> &quot;HI&quot;</a>", Lookup(s, "RadiologyTag", "say"))

        ' A second user sees the tag and may add sub-tags, but gets no delete button.
        Dim other As Site = Site.SignIn("RAD2")
        Dim seen As String = other.CallMethod("LoadTag", study)
        Assert.Contains("REVIEW", seen)
        Assert.DoesNotContain("btnDelete", seen)
        Assert.Contains("btnaddnewtag", seen)

        Assert.Equal("Success", s.CallMethod("DeleteTagRadiology", New With {.tagslno = CLng(tagNo)}))
        Assert.Equal("", s.CallMethod("LoadTag", study))
        ' A second delete of the same number removes no row, so the answer is "Failure".
        Assert.Equal("Failure", s.CallMethod("DeleteTagRadiology", New With {.tagslno = CLng(tagNo)}))
        Assert.Empty(s.Click("btnSearch", {"txtTagSearch", "review"}))
    End Sub

    <Fact>
    Public Sub PriorityIsStoredShownAndFiltered()
        Dim s As Site = Site.SignIn()
        Dim study = New With {.bmcslno = "2", .bmccnt = "1", .pdcode = "P3"}
        ' The priority is saved as the code "L". LoadPriority returns that code, the filter finds
        ' the study by it, and the list shows it as "Low Priority".
        Assert.Equal("Success", s.CallMethod("savePriority", New With {.priority = "L", study.bmcslno, study.bmccnt, study.pdcode}))
        Assert.Equal("L", s.CallMethod("LoadPriority", New With {.docode = "1", study.bmcslno, study.bmccnt, study.pdcode}))
        Assert.Equal({"BINDU MATHEW"}, s.Click("btnSearch", {"cmbPriorityFilter", "L"}))
        Assert.Contains("title='Low Priority'", s.Html)
        ' Study 99 matches no row, so the update changes nothing and the answer is "Failure".
        Assert.Equal("Failure", s.CallMethod("savePriority", New With {.priority = "H", .bmcslno = "99", .bmccnt = "1", .pdcode = "P3"}))
    End Sub
End Class
