Imports OpenQA.Selenium
Imports OpenQA.Selenium.Chrome
Imports OpenQA.Selenium.Support.UI
Imports Xunit

''' <summary>The page's script in Debian's chromium: the delete box of an edit row and ShowError.</summary>
Public Class BrowserTests
    <Fact>
    Public Sub DeleteBoxDeletesTheTemplateAndShowErrorShowsTheMessage()
        ' Seeds a custom template of GEN, the department the page opens on, so the row is visible
        ' without choosing a department.
        PageClient.Scalar("INSERT INTO discharge_template (dp_code, dtc_desc, dtc_dbcolumnname, dtc_displaydesc, dtn_sortorder, maintype, dtc_custom) VALUES ('GEN', 'Spare Notes', 'SPARE', 'Spare Notes', 6, 'E', 'Y')")
        Dim options As New ChromeOptions With {.BinaryLocation = "/usr/bin/chromium"}
        options.AddArguments("--headless", "--no-sandbox", "--disable-gpu", "--no-first-run", "--disable-background-networking", "--disable-component-update", "--disable-sync")
        Using driver As New ChromeDriver(ChromeDriverService.CreateDefaultService("/usr/bin", "chromedriver"), options)
            Dim wait As New WebDriverWait(driver, TimeSpan.FromSeconds(15))
            ' Postbacks replace the grid while the waits poll, so stale element references are
            ' retried instead of failing the test.
            wait.IgnoreExceptionTypes(GetType(StaleElementReferenceException))
            driver.Navigate().GoToUrl(PageClient.Url)
            driver.FindElement(By.XPath("//tr[contains(., 'Spare Notes')]//a[contains(@id, 'lnkEdit')]")).Click()
            wait.Until(Function(d) d.FindElement(By.CssSelector("#RowDelete input")).Displayed)
            driver.FindElement(By.CssSelector("#RowDelete input")).Click()
            ' The delete box asks for confirmation through a script alert, and accepting it sends
            ' the delete.
            driver.SwitchTo().Alert().Accept()
            wait.Until(Function(d) Not d.FindElement(By.Id("grdDischargeMast")).Text.Contains("Spare Notes"))

            ' Title and column name are filled but the required title is left empty. The add is
            ' therefore refused at the required-title check, and ShowError writes that message
            ' into #msg.
            driver.FindElement(By.CssSelector("#grdDischargeMast [name$='txtheadActualtitle']")).SendKeys("Plan")
            driver.FindElement(By.CssSelector("#grdDischargeMast [name$='txtheadColumnName']")).SendKeys("PLAN")
            driver.FindElement(By.Id("btnAddNew")).Click()
            wait.Until(Function(d) d.FindElement(By.Id("msg")).Text = "Error: Must Enter Required Title")
        End Using
    End Sub
End Class
