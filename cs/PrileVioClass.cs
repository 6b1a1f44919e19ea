/*
 * Serves a web helpdesk ticket page backed by an OLE DB database, choosing one of several views or
 * a save action from the "act" request value. A new or edited ticket opens as a two-frame page:
 * the left frame shows the category tree and the right frame shows the edit form. Clicking a
 * category in the tree reloads the edit frame with that category, which rebuilds the dotted
 * category path and recomputes the redline from the working-hours table. Posting the form saves
 * the ticket, appends an entry to the actions log and redirects to the ticket list. The methods
 * share the connection, command, reader and query fields and the loop counters i and j, which each
 * method sets up again before use.
 */
using System;
using System.Configuration;
using System.Linq;
using System.ComponentModel;
using System.Data;
using System.Data.OleDb;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Microsoft.VisualBasic;
using System.Text;
using System.Text.RegularExpressions;

/// <summary>
/// Builds every response by writing HTML strings directly to Response instead of using server
/// controls. Each request runs exactly one of the display or save methods, chosen in Page_Load.
/// </summary>
public class PrileVioClass : System.Web.UI.Page
{
    /// <summary>
    /// Four connections let up to four readers stay open at once, one per nesting level in the
    /// category-path and category-tree code. Each method opens the connections it needs and closes
    /// them before it returns.
    /// </summary>
    OleDbConnection cn1;
    OleDbConnection cn2;
    OleDbConnection cn3;
    OleDbConnection cn4;
    /// <summary>
    /// Commands, query strings and readers are numbered to match the connections, so level N of a
    /// nested lookup always uses cmdN, myQueryN and readerN on cnN.
    /// </summary>
    OleDbCommand cmd1;
    OleDbCommand cmd2;
    OleDbCommand cmd3;
    OleDbCommand cmd4;
    string myQuery1;
    string myQuery2;
    string myQuery3;
    string myQuery4;
    OleDbDataReader reader1;
    OleDbDataReader reader2;
    OleDbDataReader reader3;
    OleDbDataReader reader4;
    /// <summary>
    /// All four connection strings are set to the same configured value in Page_Load; they are kept
    /// separate only so that each connection has its own field.
    /// </summary>
    string myConn1;
    string myConn2;
    string myConn3;
    string myConn4;
    /// <summary>
    /// Used as the form action, the tree's self-links and the redirect target after a save, so the
    /// page must be deployed under this file name.
    /// </summary>
    string ScriptSelfName = "prilevio.aspx";
    /// <summary>
    /// Shared loop counters. DisplayTreeCategories expects i to start at 0, because it uses i as
    /// the next free slot in ids without resetting it.
    /// </summary>
    int i, j;
    /// <summary>
    /// Ancestor chain of the category being expanded in the tree: ids[0] is the requested category
    /// and the last element is the top of the chain.
    /// </summary>
    int[] ids;
    /// <summary>
    /// Index 0 holds an empty string in this table and in the month, hour and minute tables, so
    /// index 1 is the first real entry. For example, DayOfMonth[7] is "07" and MonthNames[3] is
    /// "March".
    /// </summary>
    string[] DayOfMonth = { "", "01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31" };
    string[] MonthNames = { "", "January", "February", "March", "April", "May", "June", "July", "August", "September", "October", "November", "December" };
    /// <summary>
    /// An empty string followed by 11 years, running from five years before the current year to
    /// five years after it. Index 6 is therefore the current year, and the remind and redline year
    /// lists show only these 11 years.
    /// </summary>
    string[] Years = new[] { "" }.Concat(Enumerable.Range(DateTime.Today.Year - 5, 11).Select(y => y.ToString())).ToArray();
    /// <summary>
    /// Hours[1] to Hours[24] hold "00" to "23". Minutes[1] to Minutes[12] hold "00" to "55" in
    /// steps of five, so a redline minute that is not a multiple of five matches no option.
    /// </summary>
    string[] Hours = { "", "00", "01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23" };
    string[] Minutes = { "", "00", "05", "10", "15", "20", "25", "30", "35", "40", "45", "50", "55" };
    /// <summary>
    /// Indexed by month number (1 to 12) when SubmitTicketBtn builds Access date literals such as
    /// #7-Mar-yyyy#.
    /// </summary>
    string[] MonthNamesShot = { "", "Jan", "Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec" };
    string[] DayOfWeekNamesShot = { "Su", "Mo", "Tu", "We", "Th", "Fr", "Sa" };
    string[] DayOfWeekNamesFull = { "Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday" };

    /// <summary>
    /// Reads the request values, turns each missing numeric value into 0 and clamps negative ones
    /// to 0, then calls exactly one handler. Any action not listed falls back to the ticket list.
    /// </summary>
    public void Page_Load(System.Object Sender, System.EventArgs E)
    {
        // Reads the connection string from appSettings; the copies below let cn2 to cn4 open the
        // same database.
        myConn1 = ConfigurationSettings.AppSettings["ConnectionString"];
        myConn2 = myConn1;
        myConn3 = myConn1;
        myConn4 = myConn1;

        string Act;
        if (Request["act"] == null)
        {
            Act = "";
        }
        else
        {
            Act = Request["act"];
        }

        int ID;
        if (Request["id"] == null)
        {
            ID = 0;
        }
        else
        {
            // int.Parse throws FormatException on a non-numeric id. A negative id becomes 0, which
            // the edit form treats as a new ticket.
            ID = int.Parse(Request["id"]);
            if (ID < 0)
                ID = 0;
        }

        // Redirect is read but not passed to any handler.
        string Redirect = "";
        if (Request["redirect"] != null)
        {
            Redirect = Request["redirect"];
        }

        string AssignedTo;
        if (Request["assignedto"] == null)
        {
            AssignedTo = "";
        }
        else
        {
            AssignedTo = Request["assignedto"];
        }

        string ActForTickets;
        if (Request["actfortickets"] == null)
        {
            ActForTickets = "";
        }
        else
        {
            ActForTickets = Request["actfortickets"];
        }

        int SelectedCategoryFromTree;
        if (Request["categoryid"] == null)
        {
            SelectedCategoryFromTree = 0;
        }
        else
        {
            // The categoryid value arrives only when the user clicks a category in the tree frame.
            // A value above 0 makes DisplayEditTicket rebuild the category path and the redline.
            SelectedCategoryFromTree = int.Parse(Request["categoryid"]);
            if (SelectedCategoryFromTree < 0)
                SelectedCategoryFromTree = 0;
        }

        int SelectedTicketID;
        if (Request["idforticket"] == null)
        {
            SelectedTicketID = 0;
        }
        else
        {
            // The idforticket value is the ticket being edited. The tree frame carries it so that
            // every category link can point the edit frame back at the same ticket.
            SelectedTicketID = int.Parse(Request["idforticket"]);
            if (SelectedTicketID < 0)
                SelectedTicketID = 0;
        }

        // editticket and newticket produce the frameset. Their "frame" variants produce the edit
        // form inside it. The two save actions both go to SubmitTicketBtn, which tells them apart
        // by the action string.
        if ((Act == "editticket") | (Act == "newticket"))
        {
            PrintEditTicketFramePage(Act, ID);
        }
        else if ((Act == "editticketframe") | (Act == "newticketframe"))
        {
            DisplayEditTicket(Act, ID, SelectedCategoryFromTree);
        }
        else if (Act == "treecategories")
        {
            DisplayTreeCategories(ID, ActForTickets, SelectedTicketID);
        }
        else if (Act == "listtickets")
        {
            DisplayListTickets(AssignedTo);
        }
        else if ((Act == "savenewticket") | (Act == "saveeditedticket"))
        {
            SubmitTicketBtn(ID, Act);
        }
        else
        {
            DisplayListTickets(AssignedTo);
        }
    }

    /// <summary>
    /// Writes a frameset whose left frame loads the category tree and whose right frame loads the
    /// edit form. Both frames receive Act with "frame" appended, so the tree's links reload the
    /// edit frame with the same action. For example, act=editticket&amp;id=5 produces frames for
    /// act=treecategories&amp;idforticket=5&amp;actfortickets=editticketframe and for
    /// act=editticketframe&amp;id=5.
    /// </summary>
    public void PrintEditTicketFramePage(string Act, int ID)
    {
        Response.Write("<head><TITLE>IXDEZO Tickets System</TITLE></head>" + "<frameset cols=\"200,*\" frameborder=no framespacing=1>" + "<frame name=\"categoryFrame\" id=\"categoryFrame\" src=\"?act=treecategories&idforticket=" + Convert.ToString(ID) + "&actfortickets=" + Act + "frame\" marginheight=10 marginwidth=5 scrolling=auto>" + "<frame name=\"editTicketFrame\" id=\"editTicketFrame\" src=\"?act=" + Act + "frame&id=" + Convert.ToString(ID) + "\" marginheight=20 marginwidth=20 scrolling=auto height=100%>" + "</frameset>");
    }

    /// <summary>
    /// Renders the ticket form inside the edit frame. The method loads the ticket row by ID,
    /// optionally replaces its category path and redline using the category picked in the tree, and
    /// then writes the header, the user and assignee lists, priority, remind and redline dates, two
    /// rich-text editors, the actions log and the status list. Only cn1 stays open for the whole
    /// method. cn2 to cn4 are opened and closed inside the category branch.
    /// </summary>
    public void DisplayEditTicket(string TypeForm, int ID, int SelectedCategoryFromTree)    // Редактирование тикета
    {
        Response.Write("<HTML>");
        Response.Write("<HEAD>");
        Response.Write("<TITLE>Edit Ticket</TITLE>");
        Response.Write("<meta http-equiv=\"Content-Type\" content=\"text/html; charset=windows-1251\">");
        Response.Write("<META NAME=\"TITLE\" CONTENT=\"HelpDesk on the Web\">");
        Response.Write("<link rel=stylesheet type=text/css href=style.css>");
        Response.Write("</HEAD>");
        // On load the page fills the problem editor through PageText1Init and resizes an element
        // named central_frame in the top window to fit the content height plus 40 pixels.
        Response.Write("<BODY onload=\"parent.editTicketFrame.PageText1Init(); top.document.getElementById('central_frame').style.height=document.body.scrollHeight+40;\">");
        Response.Write("<center>");
        Response.Write("<table border=0 width=640>");
        Response.Write("<tr>");
        Response.Write("<td align=center>");
        Response.Write("<a href=\"?act=listtickets\" target=_parent>Open tickets</a>&nbsp;::&nbsp;");
        Response.Write("<a href=\"?act=newticket\" target=_parent>Add new ticket</a>&nbsp;::&nbsp;");
        Response.Write("<a href=\"?act=listtickets\" target=_parent>Similar tickets</a>&nbsp;::&nbsp;");
        Response.Write("<a href=\"?act=listtickets\" target=_parent>Tickets Today</a>&nbsp;::&nbsp;");
        Response.Write("</td>");
        Response.Write("</tr>");
        Response.Write("</table>");
        // The client script is shared by both editors. Mode1 and Mode2 track whether editor 1 or 2
        // is showing rendered text or raw HTML, and num_window records which editor the link tools
        // act on.
        Response.Write("<script language=\"JavaScript\">");
        Response.Write("var num_window = 1;");
        Response.Write("var Mode1 = 'text';");
        Response.Write("var Mode2 = 'text';");
        Response.Write("function PasteURL(type1,url1,text1) {");
        Response.Write("\tvar range;");
        Response.Write("\tif(text1=='') text1=url1;");
        Response.Write("\tif(type1=='file') url1=\"file://\"+url1;");
        Response.Write("\tif(type1=='ticket') {");
        Response.Write("\t\turl1=\"?act=editticket&id=\"+text1;");
        Response.Write("\t\ttext1=\"Ticket \"+text1;");
        Response.Write("\t}");
        Response.Write("\tif(num_window==1) {");
        Response.Write("\t\trange = document.PageTextComp1.DOM.selection.createRange();");
        Response.Write("\t}");
        Response.Write("\telse if(num_window==2) {");
        Response.Write("\t\trange = document.PageTextComp2.DOM.selection.createRange();");
        Response.Write("\t}");
        Response.Write("\trange.pasteHTML('<A HREF=\"'+url1+'\">'+text1+'</A>');");
        Response.Write("\trange.select();");
        Response.Write("\tif(num_window==1) {");
        Response.Write("\t\tdocument.PageTextComp1.focus();");
        Response.Write("\t}");
        Response.Write("\telse if(num_window==2) {");
        Response.Write("\t\tdocument.PageTextComp2.focus();");
        Response.Write("\t}");
        Response.Write("};");
        // Toggles one editor between views. In text mode it shows the raw HTML as plain text.
        // Going back, it turns each newline into <br> and removes <DIR> tags before reapplying the
        // result as HTML.
        Response.Write("function ChangeModeTickets(Comp,nw) {");
        Response.Write("\tvar pattern1 = /\\n/ig;");
        Response.Write("\tvar pattern2 = /<DIR>/ig;");
        Response.Write("\tvar html_converted;");
        Response.Write("\tif (nw == 1 && Mode1 == 'text') {");
        Response.Write("\t\tComp.DOM.body.innerText = Comp.DOM.body.innerHTML;");
        Response.Write("\t\tMode1 = 'html';");
        Response.Write("\t}");
        Response.Write("\telse if (nw == 2 && Mode2 == 'text') {");
        Response.Write("\t\tComp.DOM.body.innerText = Comp.DOM.body.innerHTML;");
        Response.Write("\t\tMode2 = 'html';");
        Response.Write("\t}");
        Response.Write("\telse if (nw == 1 && Mode1 == 'html') {");
        Response.Write("\t\thtml_converted = Comp.DOM.body.innerText.replace(pattern1, \"<br>\");");
        Response.Write("\t\tComp.DOM.body.innerHTML = html_converted.replace(pattern2, \"\");");
        Response.Write("\t\tMode1 = 'text';");
        Response.Write("\t}");
        Response.Write("\telse if (nw == 2 && Mode2 == 'html') {");
        Response.Write("\t\thtml_converted = Comp.DOM.body.innerText.replace(pattern1, \"<br>\");");
        Response.Write("\t\tComp.DOM.body.innerHTML = html_converted.replace(pattern2, \"\");");
        Response.Write("\t\tMode2 = 'text';");
        Response.Write("\t}");
        Response.Write("};");
        Response.Write("function ChangeModeTicketsToText() {");
        Response.Write("\tif (Mode1 == 'html') {");
        Response.Write("\t\tdocument.PageTextComp1.DOM.body.innerHTML = replace(document.PageTextComp1.DOM.body.innerText.replace(\"\\n\", \"<br>\"),\"\\r\", \"<br>\");");
        Response.Write("\t\tMode1 = 'text';");
        Response.Write("\t}");
        Response.Write("\tif (Mode2 == 'html') {");
        Response.Write("\t\tdocument.PageTextComp2.DOM.body.innerHTML = replace(document.PageTextComp2.DOM.body.innerText.replace(\"\\n\", \"<br>\"),\"\\r\", \"<br>\");");
        Response.Write("\t\tMode2 = 'text';");
        Response.Write("\t}");
        Response.Write("};");
        // Forces both editors back to text mode so that their HTML is rendered markup, copies each
        // editor's HTML into the hidden ticket_problem and ticket_current_action fields, and
        // disables the save button before submitting to stop double posts.
        Response.Write("function SubmitFormEvent() {");
        Response.Write("\tChangeModeTicketsToText();");
        Response.Write("\teditticketform.ticket_problem.value=document.PageTextComp1.DOM.body.innerHTML;");
        Response.Write("\teditticketform.ticket_current_action.value=document.PageTextComp2.DOM.body.innerHTML;");
        Response.Write("\teditticketform.btn_save_ticket.disabled = true;");
        Response.Write("\teditticketform.submit();");
        Response.Write("};");
        Response.Write("function ChangeLabelTickets(nw) {");
        Response.Write("\tif(nw==1 && Mode1 == 'html') {");
        Response.Write("\t\tTxtToHtml1.innerHTML = \"<b>Html</b>&nbsp;\";");
        Response.Write("\t}");
        Response.Write("\telse if(nw==2 && Mode2 == 'html') {");
        Response.Write("\t\tTxtToHtml2.innerHTML = \"<b>Html</b>&nbsp;\";");
        Response.Write("\t}");
        Response.Write("\telse if(nw==1 && Mode1 == 'text') {");
        Response.Write("\t\tTxtToHtml1.innerHTML = \"<b>Text</b>&nbsp;\";");
        Response.Write("\t}");
        Response.Write("\telse if(nw==2 && Mode2 == 'text') {");
        Response.Write("\t\tTxtToHtml2.innerHTML = \"<b>Text</b>&nbsp;\";");
        Response.Write("\t}");
        Response.Write("};");
        Response.Write("function OpenLinkWindow() {");
        Response.Write("\tif(num_window==1) {");
        Response.Write("\t\trange = document.PageTextComp1.DOM.selection.createRange();");
        Response.Write("\t}");
        Response.Write("\telse if(num_window==2) {");
        Response.Write("\t\trange = document.PageTextComp2.DOM.selection.createRange();");
        Response.Write("\t}");
        Response.Write("\twindow.showModalDialog('link_window.asp?LinkText='+range.text,window,'center:1;status:0;help:1;title:0;scroll:0;dialogWidth:450px;dialogHeight:150px');");
        Response.Write("};");
        // find1 and find2 select the first option in the user or assignee list whose text starts
        // with the typed value, compared case-insensitively. For example, typing "sm" selects the
        // first entry that begins with "Sm".
        Response.Write("function find1(what) {");
        Response.Write("\tfor (i=0; i<=editticketform.user_login.length-1; i++) {");
        Response.Write("\t\tif(editticketform.user_login.options[i].text.toUpperCase().indexOf(what.value.toUpperCase())==0) {");
        Response.Write("\t\t\teditticketform.user_login.selectedIndex=i;");
        Response.Write("\t\t\treturn;");
        Response.Write("\t\t}");
        Response.Write("\t}");
        Response.Write("};");
        Response.Write("function find2(what) {");
        Response.Write("\tfor (i=0; i<=editticketform.assigned_to_login.length-1; i++) {");
        Response.Write("\t\tif(editticketform.assigned_to_login.options[i].text.toUpperCase().indexOf(what.value.toUpperCase())==0) {");
        Response.Write("\t\t\teditticketform.assigned_to_login.selectedIndex=i;");
        Response.Write("\t\t\treturn;");
        Response.Write("\t\t}");
        Response.Write("\t}");
        Response.Write("};");
        // Sets the height of the named parent-frame element to this document's scroll height plus
        // 36 pixels, and does nothing if that element is missing.
        Response.Write("function initFrame(what) {");
        Response.Write("\tif(parent.document.getElementById(what)) {");
        Response.Write("\t\tparent.document.getElementById(what).height = document.body.scrollHeight+36;");
        Response.Write("\t}");
        Response.Write("}");
        Response.Write("</script>");

        //========= подготовка страницы для редактирования ==========

        string TicketState, TicketProblem, CategoryTree;
        string TicketOpenBy, TicketAssignTo, TicketBy, TicketLoginBy, TicketLastEditedBy, TicketLastEditedByLogin;
        DateTime TicketDateCreated, TicketDateUpdate, TicketDateClosed, TicketDateRedline, TicketDateRemind;
        int TicketPriorityLevel;

        // The defaults apply to a new ticket (ID 0) or to an id with no live row. Every date then
        // shows the current time and the text fields stay empty.
        TicketState = "";
        TicketProblem = "";
        TicketAssignTo = "";
        TicketBy = "";
        TicketOpenBy = "";
        TicketLoginBy = "";
        TicketLastEditedBy = "";
        TicketLastEditedByLogin = "";
        TicketPriorityLevel = 0;
        TicketDateCreated = DateTime.Now;
        TicketDateUpdate = DateTime.Now;
        TicketDateClosed = DateTime.Now;
        TicketDateRedline = DateTime.Now;
        TicketDateRemind = DateTime.Now;
        CategoryTree = "";

        cn1 = new OleDbConnection(myConn1);
        cn1.Open();

        // The two subselects turn the stored Windows logins into "lastname firstname" display
        // names. tdateremind is selected last, so it is read by ordinal 14 below, out of column
        // order.
        myQuery1 = "SELECT tcategory, tstatus, tproblem, tdatestart, tdatelastedit, tdateclosed, tdateredline, assignto, tperson, tuser, tlasteditperson, tprior," +
                            " (SELECT lname+' '+fname FROM tbl_employers WHERE winlogin=tperson) AS openedby_full_name," +
                            " (SELECT lname+' '+fname FROM tbl_employers WHERE winlogin=tlasteditperson) AS lasteditby_full_name," +
                            " tdateremind FROM tbl_tickets" +
                            " WHERE isdeleted=FALSE AND id=" + Convert.ToString(ID);
        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();
        // Every column is checked for DBNull before it is read, so a partly filled row keeps the
        // defaults for its empty columns.
        if (reader1.HasRows == true)
        {
            reader1.Read();
            if (reader1.IsDBNull(0) == false)
                CategoryTree = reader1.GetString(0);
            if (reader1.IsDBNull(1) == false)
                TicketState = reader1.GetString(1);
            if (reader1.IsDBNull(2) == false)
                TicketProblem = reader1.GetString(2);
            if (reader1.IsDBNull(3) == false)
                TicketDateCreated = reader1.GetDateTime(3);
            if (reader1.IsDBNull(4) == false)
                TicketDateUpdate = reader1.GetDateTime(4);
            if (reader1.IsDBNull(5) == false)
                TicketDateClosed = reader1.GetDateTime(5);
            if (reader1.IsDBNull(6) == false)
                TicketDateRedline = reader1.GetDateTime(6);
            if (reader1.IsDBNull(14) == false)
                TicketDateRemind = reader1.GetDateTime(14);
            if (reader1.IsDBNull(7) == false)
                TicketAssignTo = reader1.GetString(7);
            if (reader1.IsDBNull(8) == false)
                TicketBy = reader1.GetString(8);
            if (reader1.IsDBNull(9) == false)
                TicketLoginBy = reader1.GetString(9);
            if (reader1.IsDBNull(10) == false)
                TicketLastEditedByLogin = reader1.GetString(10);
            if (reader1.IsDBNull(11) == false)
                TicketPriorityLevel = reader1.GetInt32(11);
            if (reader1.IsDBNull(12) == false)
                TicketOpenBy = reader1.GetString(12);
            if (reader1.IsDBNull(13) == false)
                TicketLastEditedBy = reader1.GetString(13);
        }
        reader1.Close();

        // расчет Redline
        int Days, Hours, Minutes;
        Days = 0;
        Hours = 0;
        Minutes = 0;
        // Runs only after a category was picked in the tree. It replaces the stored category text
        // with a freshly built path and recomputes the redline from the category's day, hour and
        // minute allowance.
        if (SelectedCategoryFromTree > 0)
        {
            // Each parent lookup below keeps the reader of the level above open, so every level
            // gets its own connection.
            cn2 = new OleDbConnection(myConn2);
            cn2.Open();
            cn3 = new OleDbConnection(myConn3);
            cn3.Open();
            cn4 = new OleDbConnection(myConn4);
            cn4.Open();

            // A category that is deleted or hidden returns no row, which leaves CategoryTree
            // holding the ticket's stored category and the allowance at zero.
            myQuery1 = "SELECT cname, parentid, ndays, nhours, nminutes FROM tbl_tickets_categories WHERE id=" + Convert.ToString(SelectedCategoryFromTree) + " AND isdeleted=FALSE AND isvisible=TRUE";
            cmd1 = new OleDbCommand(myQuery1, cn1);
            reader1 = cmd1.ExecuteReader();
            if (reader1.HasRows == true)
            {
                reader1.Read();
                if (reader1.IsDBNull(0) == false)
                    CategoryTree = reader1.GetString(0);
                if (reader1.IsDBNull(2) == false)
                    Days = reader1.GetInt32(2);
                if (reader1.IsDBNull(3) == false)
                    Hours = reader1.GetInt32(3);
                if (reader1.IsDBNull(4) == false)
                    Minutes = reader1.GetInt32(4);

                // Walks up the tree through parentid, putting each ancestor's name in front with a
                // dot, for at most three ancestors. For a category C under B under A, CategoryTree
                // becomes "A.B.C". A missing or hidden ancestor ends the walk early.
                myQuery2 = "SELECT cname, parentid FROM tbl_tickets_categories WHERE id=" + Convert.ToString(reader1.GetInt32(1)) + " AND isdeleted=FALSE AND isvisible=TRUE";
                cmd2 = new OleDbCommand(myQuery2, cn2);
                reader2 = cmd2.ExecuteReader();
                if (reader2.HasRows == true)
                {
                    reader2.Read();
                    if (reader2.IsDBNull(0) == false)
                        CategoryTree = reader2.GetString(0) + "." + CategoryTree;

                    myQuery3 = "SELECT cname, parentid FROM tbl_tickets_categories WHERE id=" + Convert.ToString(reader2.GetInt32(1)) + " AND isdeleted=FALSE AND isvisible=TRUE";
                    cmd3 = new OleDbCommand(myQuery3, cn3);
                    reader3 = cmd3.ExecuteReader();
                    if (reader3.HasRows == true)
                    {
                        reader3.Read();
                        if (reader3.IsDBNull(0) == false)
                            CategoryTree = reader3.GetString(0) + "." + CategoryTree;

                        myQuery4 = "SELECT cname FROM tbl_tickets_categories WHERE id=" + Convert.ToString(reader3.GetInt32(1)) + " AND isdeleted=FALSE AND isvisible=TRUE";
                        cmd4 = new OleDbCommand(myQuery4, cn4);
                        reader4 = cmd4.ExecuteReader();
                        if (reader4.HasRows == true)
                        {
                            reader4.Read();
                            if (reader4.IsDBNull(0) == false)
                                CategoryTree = reader4.GetString(0) + "." + CategoryTree;
                        }
                        reader4.Close();
                    }
                    reader3.Close();
                }
                reader2.Close();
            }
            reader1.Close();

            // Each row holds one tbl_work_time record: [0] day-of-week id, [1] start hour, [2]
            // start minute, [3] end hour, [4] end minute, [5] 1 for a workday and 0 otherwise.
            int[,] WorkTime = new int[8, 7];


            // calculate redline
            i = 0;
            // Rows are stored by their position in ascending dayofweekid order, not by the id
            // value. The lookups by DayOfWeek below (Sunday = 0) therefore expect the table to
            // hold the days in that order starting from Sunday.
            myQuery1 = "SELECT dayofweekid, hourstart, minutestart, hourend, minuteend, isworkday FROM tbl_work_time ORDER BY dayofweekid ASC";
            cmd1 = new OleDbCommand(myQuery1, cn1);
            reader1 = cmd1.ExecuteReader();
            if (reader1.HasRows == true)
            {
                while (reader1.Read())
                {
                    WorkTime[i, 0] = reader1.GetInt32(0);
                    WorkTime[i, 1] = reader1.GetInt32(1);
                    WorkTime[i, 2] = reader1.GetInt32(2);
                    WorkTime[i, 3] = reader1.GetInt32(3);
                    WorkTime[i, 4] = reader1.GetInt32(4);
                    if (reader1.GetBoolean(5) == true)
                        WorkTime[i, 5] = 1;
                    else
                        WorkTime[i, 5] = 0;
                    i += 1;
                }
            }
            reader1.Close();

            // The redline always starts from the ticket's creation time and never from the current
            // time. For a new ticket that creation time is now.
            DateTime RedLine;
            RedLine = TicketDateCreated;

            // For each allowed day the method adds one day and then makes up to seven checks,
            // adding another day whenever the current weekday is not a workday, so non-working
            // days are skipped. For example, if Saturday and Sunday are off, one day added on a
            // Friday lands on Saturday, then Sunday, then Monday.
            if (Days > 0)
            {
                for (i = 1; i <= Days; i++)
                {
                    RedLine = RedLine.AddDays(1);
                    for (j = 1; j <= 7; j++)
                    {
                        if (WorkTime[(int)RedLine.DayOfWeek, 5] == 0)
                            RedLine = RedLine.AddDays(1);
                    }
                }
            }
            // For each allowed hour the method adds one hour and then makes 24 checks, each moving
            // the time a day forward on a non-workday or an hour forward outside the start-to-end
            // hours. For a 9 to 18 workday, a Monday 17:30 start with two hours goes to 18:30,
            // then steps hour by hour to Tuesday 09:30, and the second hour ends at 10:30.
            if (Hours > 0)
            {
                for (i = 1; i <= Hours; i++)
                {
                    RedLine = RedLine.AddHours(1);
                    for (j = 1; j <= 24; j++)
                    {
                        if (WorkTime[(int)RedLine.DayOfWeek, 5] == 0)
                            RedLine = RedLine.AddDays(1);
                        if ((RedLine.Hour < WorkTime[(int)RedLine.DayOfWeek, 1]) | (RedLine.Hour >= WorkTime[(int)RedLine.DayOfWeek, 3]))
                            RedLine = RedLine.AddHours(1);
                    }
                }
            }
            // Minutes are added as plain clock time, with no working-hours check.
            RedLine = RedLine.AddMinutes(Minutes);
            int CurrentMinuteInHour;
            // Rounds the creation minute to one decimal of an hour-hundredth and keeps the
            // difference. A minute of 37 gives 37 - 40 = -3, so the redline moves forward 3
            // minutes; a minute of 34 gives 34 - 30 = 4, so it moves back 4. With a Minutes
            // allowance that is a multiple of ten, the redline minute lands on a multiple of ten,
            // which the five-minute list can select.
            CurrentMinuteInHour = (int)Math.Round(TicketDateCreated.Minute - Math.Round(TicketDateCreated.Minute / 100D, 1) * 100D);
            TicketDateRedline = RedLine.AddMinutes(Convert.ToDouble(0 - CurrentMinuteInHour));

            // Closes the three extra connections. cn1 stays open because the rest of the form
            // still queries through it.
            cn4.Close();
            cn3.Close();
            cn2.Close();
        }


        // вывод результатов
        if (TypeForm == "newticketframe")
            TypeForm = "savenewticket";
        else if (TypeForm == "editticketframe")
            TypeForm = "saveeditedticket";

        // The "frame" action becomes its save action, so posting this form makes Page_Load call
        // SubmitTicketBtn. The form targets _parent, so the redirect after saving replaces the
        // whole frameset.
        Response.Write("<form name=editticketform action=\"" + ScriptSelfName + "\" method=post target=_parent>");
        Response.Write("    <input type=hidden name=\"act\" value=\"" + TypeForm + "\">");
        Response.Write("    <input type=hidden name=\"id\" value=\"" + Convert.ToString(ID) + "\">");

        Response.Write("<table bgcolor=\"#FFFFC0\" BORDER=0 WIDTH=640 class=border>");
        Response.Write("<tr>");
        Response.Write("<td colspan=4 nowrap>");
        // An ID of 0 marks a new ticket; Page_Load never passes a negative id here.
        if (ID > 0)
        {
            Response.Write("<font size=5>Ticket </font>");
            Response.Write("<font size=5>No." + ID + "&nbsp;&nbsp;</font>");
        }
        else
        {
            Response.Write("<font size=5>New Ticket&nbsp;&nbsp;</font>");
        }
        Response.Write("<td align=right width=100%><INPUT TYPE=Button VALUE='Save Ticket' onclick=\"SubmitFormEvent()\">");
        Response.Write("</td>");

        Response.Write("<tr>");
        Response.Write("<td nowrap>");
        Response.Write("<b>Opened by:");
        Response.Write("<td nowrap>" + TicketOpenBy + "");
        Response.Write("<td nowrap> " + Convert.ToString(TicketDateCreated.Day) + " " + MonthNames[TicketDateCreated.Month] + " " + Convert.ToString(TicketDateCreated.Year) + ", " + TicketDateCreated.ToString("HH:mm"));
        // The closing date is shown only when the stored status is exactly "closed".
        if (TicketState == "closed")
        {
            Response.Write("<td><td align=right nowrap><b>CLOSED</b> " + Convert.ToString(TicketDateClosed.Day) + " " + MonthNames[TicketDateClosed.Month] + " " + Convert.ToString(TicketDateClosed.Year) + ", " + TicketDateClosed.ToString("HH:mm"));
        }
        Response.Write("</tr>");
        Response.Write("<tr>");
        Response.Write("<td>");
        Response.Write("<b>Last Edited by:");
        Response.Write("<td nowrap>" + TicketLastEditedBy + "</td>");
        Response.Write("<td nowrap> " + Convert.ToString(TicketDateUpdate.Day) + " " + MonthNames[TicketDateUpdate.Month] + " " + Convert.ToString(TicketDateUpdate.Year) + ", " + TicketDateUpdate.ToString("HH:mm"));
        Response.Write("<td>");
        Response.Write("</table>");

        Response.Write("<table bgcolor=\"#E0FFE0\" border=0 width=640 class=border>");
        Response.Write("<tr><td align=left nowrap><b>User Name:");
        Response.Write("<td nowrap>");
        // Lists only employees with a last name, first name and login. The option value is the
        // login, and the option whose login equals the ticket's tuser is preselected.
        myQuery1 = "SELECT lname, fname, ephone, winlogin FROM tbl_employers WHERE LEN(lname)>0 AND LEN(fname)>0 AND LEN(winlogin)>0 ORDER BY lname";
        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();
        if (reader1.HasRows == true)
        {
            Response.Write("<input type=text name=\"find_user_login\" id=\"find_user_login\" size=10 onKeyUp=\"find1(this);\">");
            Response.Write("&nbsp;<select name=\"user_login\" id=\"user_login\" style=\"width: 250px;\">");
            while (reader1.Read())
            {
                // The SQL filter is repeated here as DBNull checks, since LEN on a null does not
                // pass the filter and any row reaching this point must still be safe to read with
                // GetString.
                if ((reader1.IsDBNull(0) == false) & (reader1.IsDBNull(1) == false) & (reader1.IsDBNull(3) == false))
                {
                    Response.Write("<option value=\"" + reader1.GetString(3) + "\"");
                    if (reader1.GetString(3) == TicketLoginBy)
                        Response.Write(" selected");
                    Response.Write(">" + reader1.GetString(0) + ", " + reader1.GetString(1));
                    if (reader1.IsDBNull(2) == false)
                    {
                        Response.Write("&nbsp;#&nbsp;" + reader1.GetString(2));
                    }
                }
            }
            Response.Write("</select>");
        }
        reader1.Close();
        Response.Write("</td>");
        Response.Write("</tr>\r\n");

        Response.Write("<tr>\r\n");
        Response.Write("<td align=left nowrap><b>Assigned to:");
        Response.Write("<td nowrap>\r\n");
        // Same employee list as above, but the value posts as assigned_to_login and the
        // preselected option is the one matching the ticket's assignto login.
        myQuery1 = "SELECT lname, fname, ephone, winlogin FROM tbl_employers WHERE LEN(lname)>0 AND LEN(fname)>0 AND LEN(winlogin)>0 ORDER BY lname";
        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();
        if (reader1.HasRows == true)
        {
            Response.Write("<input type=text name=\"find_assigned_to_login\" id=\"find_assigned_to_login\" size=10 onKeyUp=\"find2(this);\">");
            Response.Write("&nbsp;<select name=\"assigned_to_login\" id=\"assigned_to_login\" style=\"width: 250px;\">");
            while (reader1.Read())
            {
                if ((reader1.IsDBNull(0) == false) & (reader1.IsDBNull(1) == false) & (reader1.IsDBNull(3) == false))
                {
                    Response.Write("<option value=\"" + reader1.GetString(3) + "\"");
                    if (reader1.GetString(3) == TicketAssignTo)
                        Response.Write(" selected");
                    Response.Write(">" + reader1.GetString(0) + ", " + reader1.GetString(1));
                    if (reader1.IsDBNull(2) == false)
                    {
                        Response.Write("&nbsp;#&nbsp;" + reader1.GetString(2));
                    }
                }
            }
            Response.Write("</select>");
        }
        reader1.Close();
        Response.Write("</td></tr>\r\n");

        // приоритет
        Response.Write("<tr>");
        Response.Write("<td>\r\n");
        Response.Write("<b>Приоритет:<td nowrap>\r\n");
        // Priority options come from tbl_tickets_priorities in table order, and the option whose
        // id equals the ticket's tprior is preselected. A new ticket has priority 0, which may
        // match no option.
        myQuery1 = "SELECT id, name, description FROM tbl_tickets_priorities";
        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();
        if (reader1.HasRows == true)
        {
            Response.Write("<select name=\"priority_level\" id=\"priority_level\" style=\"width: 285px;\">");
            while (reader1.Read())
            {
                if ((reader1.IsDBNull(0) == false) & (reader1.IsDBNull(1) == false) & (reader1.IsDBNull(2) == false))
                {
                    Response.Write("<option value=\"" + Convert.ToString(reader1.GetInt32(0)) + "\"");
                    if (reader1.GetInt32(0) == TicketPriorityLevel)
                        Response.Write(" selected");
                    // Decoding before encoding prevents double encoding. Stored text "a &amp; b"
                    // decodes to "a & b" and encodes back to "a &amp; b", while raw "a & b" also
                    // comes out as "a &amp; b".
                    Response.Write(">" + HttpUtility.HtmlEncode(HttpUtility.HtmlDecode(reader1.GetString(1))) + ":" + HttpUtility.HtmlEncode(HttpUtility.HtmlDecode(reader1.GetString(2))) + "\r\n");
                }
            }
            Response.Write("</select>\r\n");
        }
        reader1.Close();
        Response.Write("</td>");
        Response.Write("</tr>\r\n");

        // категорийное дерево
        Response.Write("<tr><td nowrap valign=top><b>Problem category: </font></b><br>");
        Response.Write("(select from tree)");
        // Read-only, so the category can change only by reloading this frame from the tree with a
        // new categoryid.
        Response.Write("<td nowrap><input name=\"ticket_category\" id=\"ticket_category\" type=text readonly style=\"width: 100%;\" value='" + HttpUtility.HtmlEncode(CategoryTree) + "' >");

        // Напоминание
        Response.Write("<tr><td nowrap> Remind: ");
        Response.Write("<td width=100%> <select id=\"ticket_day_remind\" name=\"ticket_day_remind\">");
        // The posted value is the two-digit day, such as "07", which SubmitTicketBtn parses back
        // to 7. Months post their number from 1 to 12, and SubmitTicketBtn uses that number as the
        // index into MonthNamesShot.
        for (i = 1; i <= 31; i++)
        {
            Response.Write("<option value=\"" + DayOfMonth[i] + "\"");
            if (i == TicketDateRemind.Day)
                Response.Write(" selected");
            Response.Write(">" + DayOfMonth[i] + "</option>");
        }
        Response.Write("\t\t\t</select>");
        Response.Write(" <select id=\"ticket_month_remind\" name=\"ticket_month_remind\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Convert.ToString(i) + "\"");
            if (i == TicketDateRemind.Month)
                Response.Write(" selected");
            Response.Write(">" + MonthNames[i] + "</option>");
        }
        Response.Write("\t\t\t</select>");
        Response.Write(" <select id=\"ticket_year_remind\" name=\"ticket_year_remind\">");
        // Conversion.Val turns the year string into a number for comparison. If the stored year
        // lies outside the 11 years listed, no option is marked selected.
        for (i = 1; i <= 11; i++)
        {
            Response.Write("<option value=\"" + Years[i] + "\"");
            if (Conversion.Val(Years[i]) == TicketDateRemind.Year)
                Response.Write(" selected");
            Response.Write(">" + Years[i] + "</option>");
        }
        Response.Write("</select></td></tr>");

        // Redline
        Response.Write("<tr><td nowrap> Redline: ");
        Response.Write("<td width=100%> <select id=\"ticket_day_redline\" name=\"ticket_day_redline\">");
        for (i = 1; i <= 31; i++)
        {
            Response.Write("<option value=\"" + DayOfMonth[i] + "\"");
            if (i == TicketDateRedline.Day)
                Response.Write(" selected");
            Response.Write(">" + DayOfMonth[i] + "</option>");
        }
        Response.Write("\t\t\t</select>");
        Response.Write(" <select id=\"ticket_month_redline\" name=\"ticket_month_redline\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Convert.ToString(i) + "\"");
            if (i == TicketDateRedline.Month)
                Response.Write(" selected");
            Response.Write(">" + MonthNames[i] + "</option>");
        }
        Response.Write("\t\t\t</select>");
        Response.Write(" <select id=\"ticket_year_redline\" name=\"ticket_year_redline\">");
        for (i = 1; i <= 11; i++)
        {
            Response.Write("<option value=\"" + Years[i] + "\"");
            if (Conversion.Val(Years[i]) == TicketDateRedline.Year)
                Response.Write(" selected");
            Response.Write(">" + Years[i] + "</option>");
        }
        Response.Write("</select> ");

        // Options are indexed from 1 because index 0 of Hours and Minutes is the empty entry. The
        // hour option's value is the two-digit hour, such as "09".
        Response.Write(" <select id=\"ticket_hour_redline\" name=\"ticket_hour_redline\">");
        for (i = 1; i <= 24; i++)
        {
            Response.Write("<option value=\"" + this.Hours[i] + "\"");
            if (Conversion.Val(this.Hours[i]) == TicketDateRedline.Hour)
                Response.Write(" selected");
            Response.Write(">" + this.Hours[i] + "</option>");
        }
        Response.Write("\t\t\t</select>");
        Response.Write("-<select id=\"rticket_minute_redline\" name=\"ticket_minute_redline\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + this.Minutes[i] + "\"");
            if (Conversion.Val(this.Minutes[i]) == TicketDateRedline.Minute)
                Response.Write(" selected");
            Response.Write(">" + this.Minutes[i] + "</option>");
        }
        Response.Write("</select></td></tr>");
        Response.Write("</table>\r\n");

        Response.Write("<table bgcolor='#FFE0C0' border=0 width=\"640\" class=border>\r\n");
        Response.Write("<tr><td colspan=4>\r\n");
        // первоначальная проблема
        Response.Write("<b>Problem description:</font></b><br>\r\n");
        // A single space keeps the embedded script literal non-empty. The text is then sanitized
        // and escaped because it is placed inside a single-quoted JavaScript string within another
        // string passed to setTimeout: an apostrophe would end the literal, a raw line break would
        // split it, and a backslash would start an escape sequence.
        if (TicketProblem == "")
        {
            TicketProblem = " ";
        }
        // убираем специальные символы для применения их в html/js скриптах
        TicketProblem = Strings.Replace(Strings.Replace(Strings.Replace(Strings.Replace(new Ganss.Xss.HtmlSanitizer().Sanitize(TicketProblem), "'", "&#039;"), "\r\n", ""), "\\", "&#92;"), "\r", "");
        // The hidden field starts empty; SubmitFormEvent fills it from editor 1 just before
        // submitting.
        Response.Write("<input type=hidden name=\"ticket_problem\" id=\"ticket_problem\" value=\"\">");
        Response.Write("<script language=\"JavaScript\" src=\"dhtmled.js\"></script>");
        Response.Write("<script LANGUAGE=\"javascript\" FOR=\"document.PageTextComp1\" EVENT=\"ShowContextMenu(document.PageTextComp1)\">");
        Response.Write("\treturn ShowContextMenu(document.PageTextComp1);");
        Response.Write("</script>");
        Response.Write("<script LANGUAGE=\"javascript\" FOR=\"document.PageTextComp1\" EVENT=\"ContextMenuAction(document.PageTextComp1, itemIndex)\">");
        Response.Write("\treturn ContextMenuAction(document.PageTextComp1, itemIndex);");
        Response.Write("</script>");
        Response.Write("<script language=\"JavaScript\">");
        // Called from the body onload. The 300 ms delay gives the editor control time to create
        // its DOM before the stored problem HTML is assigned to it.
        Response.Write("function PageText1Init(){");
        Response.Write("\tdocument.PageTextComp1.focus();");
        Response.Write("\tsetTimeout('document.PageTextComp1.DOM.body.innerHTML = \\'" + TicketProblem + "\\'', 300);");
        Response.Write("};");
        Response.Write("</script>");
        // The object tags are ActiveX controls identified by class id. PageTextComp1 is the editor
        // whose DOM, execCommand and focus members the toolbar links and scripts call.
        Response.Write("<object ID=\"ObjTableInfo1\" CLASSID=\"clsid:47B0DFC7-B7A3-11D1-ADC5-006008A5848C\" CLASS=\"PageTextEdit1\" VIEWASTEXT WIDTH=\"0\" HEIGHT=\"0\"></object>");
        Response.Write("\t\t<table width=98% border=0 cellpadding=0 cellspacing=0>");
        Response.Write("\t\t<tr bgcolor=#eaeaea>");
        //кнопки
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.DOM.body.innerHTML=''; document.PageTextComp1.focus()\"><img src=\"img/editor/new.gif\" border=0 width=22 height=22 alt=\"Clear\"></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_UNDO); document.PageTextComp1.focus()\"><img src=\"img/editor/undo.gif\" border=0 width=22 height=22 alt=\"Undo\"></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_REDO); document.PageTextComp1.focus()\"><img src=\"img/editor/redo.gif\" border=0 width=22 height=22 alt=\"Redo\"></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_CUT); document.PageTextComp1.focus()\"><img src=\"img/editor/cut.gif\" border=0 width=22 height=22 alt=\"Cut\"></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_COPY); document.PageTextComp1.focus()\"><img src=\"img/editor/copy.gif\" border=0 width=22 height=22 alt=\"Copy\"></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_PASTE); document.PageTextComp1.focus()\"><img src=\"img/editor/paste.gif\" border=0 width=22 height=22alt=\"Paste\"></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_BOLD); document.PageTextComp1.focus()\"><img src=\"img/editor/bold.gif\" border=0 alt=\"Bold\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_ITALIC); document.PageTextComp1.focus()\"><img src=\"img/editor/italic.gif\" border=0 alt=\"Cursive\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_UNDERLINE); document.PageTextComp1.focus()\"><img src=\"img/editor/under.gif\" border=0 alt=\"Underline\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_JUSTIFYLEFT); document.PageTextComp1.focus()\"><img src=\"img/editor/aleft.gif\" border=0 alt=\"Left align\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_JUSTIFYCENTER); document.PageTextComp1.focus()\"><img src=\"img/editor/center.gif\" border=0 alt=\"Center align\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td wudth=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_JUSTIFYRIGHT); document.PageTextComp1.focus()\"><img src=\"img/editor/aright.gif\" border=0 alt=\"Right align\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:align_justify(document.PageTextComp1); document.PageTextComp1.focus()\"><img src=\"img/editor/justify.gif\" border=0 alt=\"Justify\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_UNORDERLIST,0); document.PageTextComp1.focus()\"><img src=\"img/editor/blist.gif\" border=0 alt=\"Bullets\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_ORDERLIST,0); document.PageTextComp1.focus()\"><img src=\"img/editor/nlist.gif\" border=0 alt=\"Numbering\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_OUTDENT,0); document.PageTextComp1.focus()\"><img src=\"img/editor/ileft.gif\" border=0 alt=\"Decrease Indent\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_INDENT,0); document.PageTextComp1.focus()\"><img src=\"img/editor/iright.gif\" border=0 alt=\"Increase Indent\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_FONT, OLECMDEXECOPT_PROMPTUSER,''); document.PageTextComp1.focus()\"><img src=\"img/editor/font.gif\" border=0 alt=\"Font\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a onClick=\"num_window = 1; OpenLinkWindow(); return false\" style=\"cursor: hand\"><img src=\"img/editor/wlink.gif\" border=0 alt=\"Ссылка\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp1.execCommand(CMD_IMAGE,0); document.PageTextComp1.focus()\"><img src=\"img/editor/image.gif\" border=0 alt=\"Insert imagw\"></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=32 align=right><a onClick=\"ChangeModeTickets(document.PageTextComp1,1); ChangeLabelTickets(1); document.PageTextComp1.focus();\" title=\"Текст <-> HTML\" style=\"cursor: hand\"><label id=\"TxtToHtml1\"><b>Text</b>&nbsp;</label></a></td>");
        Response.Write("\t\t</tr>");
        Response.Write("\t\t</table>");
        // окно редактирования
        Response.Write("\t\t<table border=0 cellpadding=0 cellspacing=0 width=98%>");
        Response.Write("\t\t<tr>");
        Response.Write("\t\t\t<td>");
        Response.Write("\t\t\t\t<object ID=\"PageTextComp1\" CLASS=\"PageTextComp1\" CLASSID=\"clsid:2D360201-FFF5-11D1-8D03-00A0C959BC0A\" VIEWASTEXT width=100% height=\"150\" STYLE=\"position: 'relative'; left: 0; top: 0;\">");
        Response.Write("\t\t\t\t\t<param name=Scrollbars value=true>");
        Response.Write("\t\t\t\t</object>");
        Response.Write("\t\t\t</td>");
        Response.Write("\t\t</tr>");
        Response.Write("\t\t</table>");
        Response.Write("\t\t<br>");
        Response.Write("</table>");


        // режим прогресса
        myQuery1 = "SELECT twhat, twhen, twho FROM tbl_ticketscomments WHERE ticketid=" + Convert.ToString(ID) + " ORDER BY twhen ASC";
        // The log lists every comment for this ticket in time order. Each entry shows its time and
        // author, and its text passes through HtmlSanitizer, so it is written as HTML rather than
        // encoded.
        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();
        if (reader1.HasRows == true)
        {
            Response.Write("<table border=0 width=640 bgcolor='#E0E0E0' class=border>\r\n");
            Response.Write("<tr><td colspan=4>\r\n");
            Response.Write("<b>Actions log: </b><br>\r\n");
            while (reader1.Read())
            {
                // A row with a null text, time or author is skipped rather than shown in part.
                if ((reader1.IsDBNull(0) == false) & (reader1.IsDBNull(1) == false) & (reader1.IsDBNull(2) == false))
                {
                    Response.Write("<font color=blue>[" + Convert.ToString(reader1.GetDateTime(1)) + " - " + reader1.GetString(2) + "] -</font>\r\n");
                    Response.Write(new Ganss.Xss.HtmlSanitizer().Sanitize(reader1.GetString(0)) + "\r\n");
                    Response.Write("------------------------------------------------------------------------------------------<br>\r\n");
                }
            }
            Response.Write("</td></tr></table>\r\n");
        }
        reader1.Close();

        // текущие действия по тикету
        Response.Write("<table bgcolor='#C0E0FF' border=0 width=\"640\" class=border>\r\n");
        Response.Write("<tr><td colspan=4>\r\n");
        Response.Write("<b>Current actions:</font></b><br>\r\n");
        if (TicketProblem == "")
        {
            TicketProblem = " ";
        }
        // убираем специальные символы для применения их в html/js скриптах
        TicketProblem = Strings.Replace(Strings.Replace(Strings.Replace(Strings.Replace(TicketProblem, "'", "&#039;"), "\r\n", ""), "\\", "&#92;"), "\r", "");
        // The second editor starts empty each time. Whatever is typed there is saved as a new
        // actions-log entry rather than onto the ticket row.
        Response.Write("<input type=hidden name=\"ticket_current_action\" id=\"ticket_current_action\" value=\"\">");
        Response.Write("<object ID=\"ObjTableInfo2\" CLASSID=\"clsid:47B0DFC7-B7A3-11D1-ADC5-006008A5848C\" CLASS=\"PageTextEdit2\" VIEWASTEXT WIDTH=\"0\" HEIGHT=\"0\"></object>");
        Response.Write("\t\t<table width=98% border=0 cellpadding=0 cellspacing=0>");
        Response.Write("\t\t<tr bgcolor=#eaeaea>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.DOM.body.innerHTML=''; document.PageTextComp2.focus()\"><img src=\"img/editor/new.gif\" border=0 width=22 height=22 alt=\"Clear\"></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_UNDO); document.PageTextComp2.focus()\"><img src=\"img/editor/undo.gif\" border=0 width=22 height=22 alt=\"Undo\"></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_REDO); document.PageTextComp2.focus()\"><img src=\"img/editor/redo.gif\" border=0 width=22 height=22 alt=\"Redo\"></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_CUT); document.PageTextComp2.focus()\"><img src=\"img/editor/cut.gif\" border=0 width=22 height=22 alt=\"Cut\"></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_COPY); document.PageTextComp2.focus()\"><img src=\"img/editor/copy.gif\" border=0 width=22 height=22 alt=\"Copy\"></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_PASTE); document.PageTextComp2.focus()\"><img src=\"img/editor/paste.gif\" border=0 width=22 height=22alt=\"Paste\"></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_BOLD); document.PageTextComp2.focus()\"><img src=\"img/editor/bold.gif\" border=0 alt=\"Bold\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_ITALIC); document.PageTextComp2.focus()\"><img src=\"img/editor/italic.gif\" border=0 alt=\"Cursive\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_UNDERLINE); document.PageTextComp2.focus()\"><img src=\"img/editor/under.gif\" border=0 alt=\"Underline\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_JUSTIFYLEFT); document.PageTextComp2.focus()\"><img src=\"img/editor/aleft.gif\" border=0 alt=\"Left align\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_JUSTIFYCENTER); document.PageTextComp2.focus()\"><img src=\"img/editor/center.gif\" border=0 alt=\"Center align\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td wudth=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_JUSTIFYRIGHT); document.PageTextComp2.focus()\"><img src=\"img/editor/aright.gif\" border=0 alt=\"Right align\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:align_justify(document.PageTextComp2); document.PageTextComp2.focus()\"><img src=\"img/editor/justify.gif\" border=0 alt=\"Justify\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_UNORDERLIST,0); document.PageTextComp2.focus()\"><img src=\"img/editor/blist.gif\" border=0 alt=\"Bullets\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_ORDERLIST,0); document.PageTextComp2.focus()\"><img src=\"img/editor/nlist.gif\" border=0 alt=\"Numbering\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_OUTDENT,0); document.PageTextComp2.focus()\"><img src=\"img/editor/ileft.gif\" border=0 alt=\"Decrease Indent\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_INDENT,0); document.PageTextComp2.focus()\"><img src=\"img/editor/iright.gif\" border=0 alt=\"Increase Indent\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_FONT, OLECMDEXECOPT_PROMPTUSER,''); document.PageTextComp2.focus()\"><img src=\"img/editor/font.gif\" border=0 alt=\"Font\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a onClick=\"num_window = 2; OpenLinkWindow(); return false\" style=\"cursor: hand\"><img src=\"img/editor/wlink.gif\" border=0 alt=\"Ссылка\" width=22 height=22></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=22><a href=\"JavaScript:document.PageTextComp2.execCommand(CMD_IMAGE,0); document.PageTextComp2.focus()\"><img src=\"img/editor/image.gif\" border=0 alt=\"Insert image\"></a></td>");
        Response.Write("\t\t\t<td width=8><img src=\"img/editor/toolbar_separate.gif\" width=8 height=22></td>");
        Response.Write("\t\t\t<td width=32 align=right><a onClick=\"ChangeModeTickets(document.PageTextComp2,2); ChangeLabelTickets(2); document.PageTextComp2.focus()\" title=\"Текст <-> HTML\" style=\"cursor: hand\"><label id=\"TxtToHtml2\"><b>Text</b>&nbsp;</label></a></td>");
        Response.Write("\t\t</tr>");
        Response.Write("\t\t</table>");
        // окно редактирования
        Response.Write("\t\t<table border=0 cellpadding=0 cellspacing=0 width=98%>");
        Response.Write("\t\t<tr>");
        Response.Write("\t\t\t<td>");
        Response.Write("\t\t\t\t<object ID=\"PageTextComp2\" CLASS=\"PageTextComp2\" CLASSID=\"clsid:2D360201-FFF5-11D1-8D03-00A0C959BC0A\" VIEWASTEXT width=100% height=\"150\" STYLE=\"position: 'relative'; left: 0; top: 0;\">");
        Response.Write("\t\t\t\t\t<param name=Scrollbars value=true>");
        Response.Write("\t\t\t\t</object>");
        Response.Write("\t\t\t</td>");
        Response.Write("\t\t</tr>");
        Response.Write("\t\t</table>");
        Response.Write("\t\t<br>");

        // статус тикета
        Response.Write("<tr><td nowrap ><b>Ticket status: </font></b>&nbsp;");
        // The status values are the option text, so they post as "open", "closed" or "postponed".
        // SubmitTicketBtn compares the posted value with "closed" to decide whether to stamp a
        // closing date.
        Response.Write("<select name=\"ticket_status\" id=\"ticket_status\">");
        Response.Write("<option \"selected\">  open</option>");
        Response.Write("<option " + (TicketState == "closed" ? "selected" : "") + ">closed</option>");
        Response.Write("<option " + (TicketState == "postponed" ? "selected" : "") + ">  postponed</option>");
        Response.Write("</select>");
        Response.Write("</td>");

        // The _mailuser checkbox is posted, but SubmitTicketBtn does not read it.
        Response.Write("<td nowrap ><b>Send e-mail to user <input type=checkbox name=_mailuser>");

        Response.Write("<tr><td colspan=2 align=center>");
        Response.Write("<INPUT TYPE=\"Button\" VALUE=\"Save ticket\" name=\"btn_save_ticket\" onclick=\"SubmitFormEvent()\">");

        Response.Write("</table><br>");

        Response.Write("</form>");
        // cn1 is closed only at the end because it served every query in the method.
        cn1.Close();
    }

    /// <summary>
    /// Builds the category tree for the left frame, expanding the branch that leads to ID for up to
    /// four levels. Each category with children gets a folder icon that reloads this tree expanded
    /// at that category. Each category's icon (for leaves) and its name link open the edit frame
    /// with act=ActForTickets, the ticket id and categoryid. The method writes only a table
    /// fragment, with no html or body tags.
    /// </summary>
    public void DisplayTreeCategories(int ID, string ActForTickets, int IDTicketFromTree)   // Построить категорийное дерево
    {
        cn1 = new OleDbConnection(myConn1);
        cn1.Open();

        int CurrentID;

        CurrentID = ID;
        // URL-encoded once here, because the value is placed into every link's query string below.
        ActForTickets = HttpUtility.UrlEncode(ActForTickets);

        // Вычисляем Id дерева для отображения
        ids = new int[1];
        // Walks up the parent chain from ID. For ID 12 with parent 5, whose parent is 0, ids
        // becomes [12, 5, 0]. ID 0, or an id with no live row, leaves ids with a single element.
        ids[0] = CurrentID;
        // The field i is expected to be 0 here, so after this line it points at ids[1], the next
        // slot to fill.
        i += 1;
        while (CurrentID > 0)
        {
            myQuery1 = "SELECT id, parentid FROM tbl_tickets_categories WHERE isdeleted=FALSE AND id=" + Convert.ToString(CurrentID);
            cmd1 = new OleDbCommand(myQuery1, cn1);
            reader1 = cmd1.ExecuteReader();
            if (reader1.HasRows == true)
            {
                reader1.Read();
                // Appends the parent, including a final 0. The loop stops once a parent of 0 is
                // stored or a lookup finds no row.
                CurrentID = reader1.GetInt32(1);
                Array.Resize(ref ids, i + 1);
                ids[i] = CurrentID;
                i += 1;
            }
            else
            {
                CurrentID = 0;
            }
            reader1.Close();
        }

        // Вывод категорийного дерева

        cn2 = new OleDbConnection(myConn2);
        // cn2 to cn4 are needed because each deeper level is read while the readers of all
        // shallower levels are still open.
        cn2.Open();

        cn3 = new OleDbConnection(myConn3);
        cn3.Open();

        cn4 = new OleDbConnection(myConn4);
        cn4.Open();

        string CategoryTree = "";

        // Counts the children of the top of the chain. The counter is then decreased once per row,
        // so it reaches 0 on the last sibling, which gets the L-shaped connector while earlier
        // siblings get the T-shaped one.
        myQuery1 = "SELECT COUNT(*) FROM tbl_tickets_categories a WHERE isdeleted=FALSE AND parentid=" + Convert.ToString(ids[Information.UBound(ids, 1)]);

        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();
        reader1.Read();
        int RowsCount;
        RowsCount = reader1.GetInt32(0);
        reader1.Close();

        // The third column counts live children of each category. It decides whether the row gets
        // a folder icon that re-expands the tree or a document icon that picks the category
        // directly.
        myQuery1 = "SELECT id, cname, (SELECT COUNT(*) FROM tbl_tickets_categories b WHERE b.isdeleted=FALSE AND b.parentid=a.id) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" + Convert.ToString(ids[Information.UBound(ids, 1)]);

        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();

        if (reader1.HasRows == true)
        {
            CategoryTree += "\r\n<table border=0 cellspacing=0 cellpadding=0>\r\n";
            while (reader1.Read())
            {
                // After this decrement RowsCount is the number of siblings still to come. The
                // deeper levels reuse it to draw a vertical line (biline) while more siblings
                // follow, or a blank (noline) after the last one.
                RowsCount -= 1;
                CategoryTree += "\r\n<tr valign=top>\r\n    <td nowrap>\r\n    <table border=0 cellspacing=0 cellpadding=0><tr>\r\n      <td>";
                if (RowsCount == 0)
                    CategoryTree += "<IMG src=\"img/tickets/bLline.gif\" border=0><td>";
                else
                    CategoryTree += "<IMG src=\"img/tickets/bTline.gif\" border=0><td>";
                if (reader1.GetInt32(2) > 0)
                {
                    CategoryTree += "<a href=\"" + ScriptSelfName + "?act=treecategories&ID=" + Convert.ToString(reader1.GetInt32(0)) + "&idforticket=" + Convert.ToString(IDTicketFromTree) + "&actfortickets=" + ActForTickets + "\"><IMG src=\"img/tickets/dir.gif\" onMouseOver=(this.src=\"img/tickets/diropen.gif\") onMouseOut=(this.src=\"img/tickets/dir.gif\") border=0></A>";
                }
                else
                {
                    // A leaf's icon and its name both target editTicketFrame. The edit form
                    // reloads with categoryid set, which rebuilds the path and redline there.
                    CategoryTree += "<a target=\"editTicketFrame\" href=\"?act=" + ActForTickets + "&id=" + Convert.ToString(IDTicketFromTree) + "&categoryid=" + Convert.ToString(reader1.GetInt32(0)) + "\"><IMG src=\"img/tickets/bluedoc.gif\" onMouseOver=(this.src=\"img/tickets/reddoc.gif\") onMouseOut=(this.src=\"img/tickets/bluedoc.gif\") border=0></A>";
                }
                // The name is HTML-encoded, and the name link always selects the category, even
                // for a category that has children.
                CategoryTree += "<td valign=bottom nowrap>&nbsp;<a target=\"editTicketFrame\" href=\"?act=" + ActForTickets + "&id=" + Convert.ToString(IDTicketFromTree) + "&categoryid=" + Convert.ToString(reader1.GetInt32(0)) + "\">" + HttpUtility.HtmlEncode(reader1.GetString(1)) + "</a></tr></table>";

                // Expands only the child that lies on the ancestor chain. With ids = [12, 5, 0],
                // the top level lists the children of 0, expands under 5 (ids[1]), and the next
                // level expands under 12 (ids[0]).
                if ((Information.UBound(ids, 1) >= 1) && (reader1.GetInt32(0) == ids[Information.UBound(ids, 1) - 1]))
                {
                    // Level 2
                    int RowsCountLevel2;

                    // Level 2 repeats the top-level pattern for the children of ids[UBound-1]. It
                    // uses its own connection, counter and reader, so the loop at the level above
                    // can go on afterwards.
                    myQuery2 = "SELECT COUNT(*) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" + Convert.ToString(ids[Information.UBound(ids, 1) - 1]);

                    cmd2 = new OleDbCommand(myQuery2, cn2);
                    reader2 = cmd2.ExecuteReader();
                    reader2.Read();
                    RowsCountLevel2 = reader2.GetInt32(0);
                    reader2.Close();

                    myQuery2 = "SELECT id, cname, (SELECT COUNT(*) FROM tbl_tickets_categories b WHERE b.isdeleted=FALSE AND b.parentid=a.id) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" + Convert.ToString(ids[Information.UBound(ids, 1) - 1]);

                    cmd2 = new OleDbCommand(myQuery2, cn2);
                    reader2 = cmd2.ExecuteReader();

                    if (reader2.HasRows == true)
                    {
                        while (reader2.Read())
                        {
                            RowsCountLevel2 -= 1;
                            CategoryTree += "\r\n<tr valign=top>\r\n    <td nowrap>\r\n    <table border=0 cellspacing=0 cellpadding=0><tr>\r\n      <td>";
                            CategoryTree += "<td>";
                            // Draws the top level's line first, then this level's connector. The
                            // indentation therefore shows one cell for each level above.
                            if (RowsCount > 0)
                                CategoryTree += "<IMG src=\"img/tickets/biline.gif\" border=0>";
                            else
                                CategoryTree += "<IMG src=\"img/tickets/noline.gif\" border=0>";
                            if (RowsCountLevel2 == 0)
                                CategoryTree += "<IMG src=\"img/tickets/bLline.gif\" border=0><td>";
                            else
                                CategoryTree += "<IMG src=\"img/tickets/bTline.gif\" border=0><td>";
                            if (reader2.GetInt32(2) > 0)
                            {
                                CategoryTree += "<a href=\"" + ScriptSelfName + "?act=treecategories&ID=" + Convert.ToString(reader2.GetInt32(0)) + "&idforticket=" + Convert.ToString(IDTicketFromTree) + "&actfortickets=" + ActForTickets + "\"><IMG src=\"img/tickets/dir.gif\" onMouseOver=(this.src=\"img/tickets/diropen.gif\") onMouseOut=(this.src=\"img/tickets/dir.gif\") border=0></A>";
                            }
                            else
                            {
                                CategoryTree += "<a target=\"editTicketFrame\" href=\"?act=" + ActForTickets + "&id=" + Convert.ToString(IDTicketFromTree) + "&categoryid=" + Convert.ToString(reader2.GetInt32(0)) + "\"><IMG src=\"img/tickets/bluedoc.gif\" onMouseOver=(this.src=\"img/tickets/reddoc.gif\") onMouseOut=(this.src=\"img/tickets/bluedoc.gif\") border=0></A>";
                            }
                            CategoryTree += "<td valign=bottom nowrap>&nbsp;<a target=\"editTicketFrame\" href=\"?act=" + ActForTickets + "&id=" + Convert.ToString(IDTicketFromTree) + "&categoryid=" + Convert.ToString(reader2.GetInt32(0)) + "\">" + HttpUtility.HtmlEncode(reader2.GetString(1)) + "</a></tr></table>";

                            // Level 3 expands only when the chain has at least three elements and
                            // this row is ids[UBound-2]. Level 4 below follows the same rule with
                            // ids[UBound-3]. An ancestor chain with more elements than that leaves
                            // the chosen category itself unexpanded.
                            if ((Information.UBound(ids, 1) >= 2) && (reader2.GetInt32(0) == ids[Information.UBound(ids, 1) - 2]))
                            {
                                // Level 3
                                int RowsCountLevel3;

                                myQuery3 = "SELECT COUNT(*) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" + Convert.ToString(ids[Information.UBound(ids, 1) - 2]);

                                cmd3 = new OleDbCommand(myQuery3, cn3);
                                reader3 = cmd3.ExecuteReader();
                                reader3.Read();
                                RowsCountLevel3 = reader3.GetInt32(0);
                                reader3.Close();

                                myQuery3 = "SELECT id, cname, (SELECT COUNT(*) FROM tbl_tickets_categories b WHERE b.isdeleted=FALSE AND b.parentid=a.id) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" + Convert.ToString(ids[Information.UBound(ids, 1) - 2]);

                                cmd3 = new OleDbCommand(myQuery3, cn3);
                                reader3 = cmd3.ExecuteReader();

                                if (reader3.HasRows == true)
                                {
                                    while (reader3.Read())
                                    {
                                        RowsCountLevel3 -= 1;
                                        CategoryTree += "\r\n<tr valign=top>\r\n    <td nowrap>\r\n    <table border=0 cellspacing=0 cellpadding=0><tr>\r\n      <td>";
                                        CategoryTree += "<td>";
                                        // Each deeper row repeats the line-or-blank choice for
                                        // every level above, using the remaining-sibling counters
                                        // of the rows currently open at those levels.
                                        if (RowsCount > 0)
                                            CategoryTree += "<IMG src=\"img/tickets/biline.gif\" border=0>";
                                        else
                                            CategoryTree += "<IMG src=\"img/tickets/noline.gif\" border=0>";
                                        if (RowsCountLevel2 > 0)
                                            CategoryTree += "<IMG src=\"img/tickets/biline.gif\" border=0>";
                                        else
                                            CategoryTree += "<IMG src=\"img/tickets/noline.gif\" border=0>";
                                        if (RowsCountLevel3 == 0)
                                            CategoryTree += "<IMG src=\"img/tickets/bLline.gif\" border=0><td>";
                                        else
                                            CategoryTree += "<IMG src=\"img/tickets/bTline.gif\" border=0><td>";
                                        if (reader3.GetInt32(2) > 0)
                                        {
                                            CategoryTree += "<a href=\"" + ScriptSelfName + "?act=treecategories&ID=" + Convert.ToString(reader3.GetInt32(0)) + "&idforticket=" + Convert.ToString(IDTicketFromTree) + "&actfortickets=" + ActForTickets + "\"><IMG src=\"img/tickets/dir.gif\" onMouseOver=(this.src=\"img/tickets/diropen.gif\") onMouseOut=(this.src=\"img/tickets/dir.gif\") border=0></A>";
                                        }
                                        else
                                        {
                                            CategoryTree += "<a target=\"editTicketFrame\" href=\"?act=" + ActForTickets + "&id=" + Convert.ToString(IDTicketFromTree) + "&categoryid=" + Convert.ToString(reader3.GetInt32(0)) + "\"><IMG src=\"img/tickets/bluedoc.gif\" onMouseOver=(this.src=\"img/tickets/reddoc.gif\") onMouseOut=(this.src=\"img/tickets/bluedoc.gif\") border=0></A>";
                                        }
                                        CategoryTree += "<td valign=bottom nowrap>&nbsp;<a target=\"editTicketFrame\" href=\"?act=" + ActForTickets + "&id=" + Convert.ToString(IDTicketFromTree) + "&categoryid=" + Convert.ToString(reader3.GetInt32(0)) + "\">" + HttpUtility.HtmlEncode(reader3.GetString(1)) + "</a></tr></table>";

                                        if ((Information.UBound(ids, 1) >= 3) && (reader3.GetInt32(0) == ids[Information.UBound(ids, 1) - 3]))
                                        {
                                            // Level 4
                                            int RowsCountLevel4;

                                            myQuery4 = "SELECT COUNT(*) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" + Convert.ToString(ids[Information.UBound(ids, 1) - 3]);

                                            cmd4 = new OleDbCommand(myQuery4, cn4);
                                            reader4 = cmd4.ExecuteReader();
                                            reader4.Read();
                                            RowsCountLevel4 = reader4.GetInt32(0);
                                            reader4.Close();

                                            myQuery4 = "SELECT id, cname, (SELECT COUNT(*) FROM tbl_tickets_categories b WHERE b.isdeleted=FALSE AND b.parentid=a.id) FROM tbl_tickets_categories a WHERE a.isdeleted=FALSE AND a.parentid=" + Convert.ToString(ids[Information.UBound(ids, 1) - 3]);

                                            cmd4 = new OleDbCommand(myQuery4, cn4);
                                            reader4 = cmd4.ExecuteReader();
                                            // Level 4 is the deepest level drawn. Its entries with
                                            // children still get a folder link that re-roots the
                                            // tree there.
                                            if (reader4.HasRows == true)
                                            {
                                                while (reader4.Read())
                                                {
                                                    RowsCountLevel4 -= 1;
                                                    CategoryTree += "\r\n<tr valign=top>\r\n    <td nowrap>\r\n    <table border=0 cellspacing=0 cellpadding=0><tr>\r\n      <td>";
                                                    CategoryTree += "<td>";
                                                    if (RowsCount > 0)
                                                        CategoryTree += "<IMG src=\"img/tickets/biline.gif\" border=0>";
                                                    else
                                                        CategoryTree += "<IMG src=\"img/tickets/noline.gif\" border=0>";
                                                    if (RowsCountLevel2 > 0)
                                                        CategoryTree += "<IMG src=\"img/tickets/biline.gif\" border=0>";
                                                    else
                                                        CategoryTree += "<IMG src=\"img/tickets/noline.gif\" border=0>";
                                                    if (RowsCountLevel3 > 0)
                                                        CategoryTree += "<IMG src=\"img/tickets/biline.gif\" border=0>";
                                                    else
                                                        CategoryTree += "<IMG src=\"img/tickets/noline.gif\" border=0>";
                                                    if (RowsCountLevel4 == 0)
                                                        CategoryTree += "<IMG src=\"img/tickets/bLline.gif\" border=0><td>";
                                                    else
                                                        CategoryTree += "<IMG src=\"img/tickets/bTline.gif\" border=0><td>";
                                                    if (reader4.GetInt32(2) > 0)
                                                    {
                                                        CategoryTree += "<a href=\"" + ScriptSelfName + "?act=treecategories&ID=" + Convert.ToString(reader4.GetInt32(0)) + "&idforticket=" + Convert.ToString(IDTicketFromTree) + "&actfortickets=" + ActForTickets + "\"><IMG src=\"img/tickets/dir.gif\" onMouseOver=(this.src=\"img/tickets/diropen.gif\") onMouseOut=(this.src=\"img/tickets/dir.gif\") border=0></A>";
                                                    }
                                                    else
                                                    {
                                                        CategoryTree += "<a target=\"editTicketFrame\" href=\"?act=" + ActForTickets + "&id=" + Convert.ToString(IDTicketFromTree) + "&categoryid=" + Convert.ToString(reader4.GetInt32(0)) + "\"><IMG src=\"img/tickets/bluedoc.gif\" onMouseOver=(this.src=\"img/tickets/reddoc.gif\") onMouseOut=(this.src=\"img/tickets/bluedoc.gif\") border=0></A>";
                                                    }
                                                    CategoryTree += "<td valign=bottom nowrap>&nbsp;<a target=\"editTicketFrame\" href=\"?act=" + ActForTickets + "&id=" + Convert.ToString(IDTicketFromTree) + "&categoryid=" + Convert.ToString(reader4.GetInt32(0)) + "\">" + HttpUtility.HtmlEncode(reader4.GetString(1)) + "</a></tr></table>";
                                                }
                                            }
                                            reader4.Close();
                                        }
                                    }
                                }
                                reader3.Close();
                            }
                        }
                    }
                    reader2.Close();
                }
            }
            // Each nested row is a complete inner table inside one row of this single outer table,
            // so the closing tag is written only when the top level returned rows.
            CategoryTree += "\r\n</table>";
        }
        reader1.Close();

        // The whole tree is built in one string and written at the end, after all readers have
        // closed.
        Response.Write(CategoryTree);

        cn4.Close();
        cn3.Close();
        cn2.Close();
        cn1.Close();
    }

    /// <summary>
    /// Writes the ticket table, listing all non-deleted tickets in database order. The AssignedTo
    /// argument and the orderby links in the header do not change the query.
    /// </summary>
    public void DisplayListTickets(string AssignedTo)
    {
        bool FilterTickets;

        Response.Write("<html>");
        Response.Write("<head>");
        Response.Write("<TITLE>List Tickets</TITLE>");
        Response.Write("<meta http-equiv=\"Content-Type\" content=\"text/html; charset=windows-1251\">");
        Response.Write("<meta NAME=\"TITLE\" CONTENT=\"HelpDesk on the Web\">");
        Response.Write("<link rel=stylesheet type=text/css href=style.css>");
        Response.Write("</head>");
        Response.Write("<body onload=\"top.document.getElementById('central_frame').style.height=document.body.scrollHeight+40;\">");
        // Becomes true once at least one row passes the null filter, which decides whether the "No
        // tickets found" row is written after the loop.
        FilterTickets = false;

        cn1 = new OleDbConnection(myConn1);
        cn1.Open();

        Response.Write("<form name=\"ticketsfilter\" action=\"" + ScriptSelfName + "\"  method=\"post\">");
        Response.Write("    <input type=hidden name=\"act\" value=\"listtickets\">");
        Response.Write("<center><a href=\"?act=listtickets\">Open tickets</a>&nbsp;::&nbsp;");
        Response.Write("<a href=\"?act=newticket\">Add new ticket</a>&nbsp;::&nbsp;");
        Response.Write("<a href=\"?act=listtickets\">Similar tickets</a>&nbsp;::&nbsp;");
        Response.Write("<a href=\"?act=listtickets\">Tickets Today</a></center><br>");
        Response.Write("<table border=1 cellspacing=0 cellpadding=2 width=100% >");
        Response.Write("<tr><th><a href=\"?act=listtickets&orderby=id\">ID</a></th><th><a href=\"?act=listtickets&orderby=prior\">Prior</a></th><th><a href=\"?act=listtickets&orderby=user\">User</a></th><th><a href=\"?act=listtickets&orderby=person\">Person</a></th><th><a href=\"?act=listtickets&orderby=assign\">Assign</a></th><th><a href=\"?act=listtickets&orderby=open\">Open</a></th><th><a href=\"?act=listtickets&orderby=redline\">Redline</a></th><th><a href=\"?act=listtickets&orderby=category\">Category</a></th></tr>");

        // The three subselects turn the assignee, opener and user logins into "lastname
        // firstname". A login with no matching employee yields null, and that row is then skipped
        // by the check below.
        myQuery1 = "SELECT id, tcategory, tstatus, tproblem, tdatestart, tdateclosed, tdateredline, (SELECT lname+' '+fname FROM tbl_employers WHERE winlogin=assignto) AS assignto, (SELECT lname+' '+fname FROM tbl_employers WHERE winlogin=tperson) AS tperson, (SELECT lname+' '+fname FROM tbl_employers WHERE winlogin=tuser) AS tuser, tprior FROM tbl_tickets WHERE isdeleted=FALSE";
        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();
        if (reader1.HasRows == true)
        {
            while (reader1.Read())
            {
                // Every shown column except the closing date (ordinal 5) must be non-null, so a
                // ticket with no redline, no priority or an unknown login does not appear in the
                // list.
                if ((reader1.IsDBNull(0) == false) & (reader1.IsDBNull(1) == false) & (reader1.IsDBNull(2) == false) & (reader1.IsDBNull(3) == false) & (reader1.IsDBNull(4) == false) & (reader1.IsDBNull(6) == false) & (reader1.IsDBNull(7) == false) & (reader1.IsDBNull(8) == false) & (reader1.IsDBNull(9) == false) & (reader1.IsDBNull(10) == false))
                {
                    Response.Write("<tr>");
                    Response.Write("<td><a href=\"?act=editticket&id=" + Convert.ToString(reader1.GetInt32(0)) + "\">" + Convert.ToString(reader1.GetInt32(0)) + "</a></td>");
                    Response.Write("<td>" + Convert.ToString(reader1.GetInt32(10)) + "</td>");
                    Response.Write("<td>" + HttpUtility.HtmlEncode(reader1.GetString(9)) + "</td>");
                    Response.Write("<td>" + HttpUtility.HtmlEncode(reader1.GetString(8)) + "</td>");
                    Response.Write("<td>" + HttpUtility.HtmlEncode(reader1.GetString(7)) + "</td>");
                    Response.Write("<td>" + Convert.ToString(reader1.GetDateTime(4)) + "</td>");
                    Response.Write("<td>" + Convert.ToString(reader1.GetDateTime(6)) + "</td>");
                    Response.Write("<td>" + HttpUtility.HtmlEncode(reader1.GetString(1)) + "</td>");
                    Response.Write("</tr>");
                    // Each ticket ID links back to the editticket action, which opens the frameset
                    // for that ticket.
                    FilterTickets = true;
                }
            }
        }
        else
        {
            Response.Write("<tr><td colspan=8 align=center><br><b>No tickets found</b><br><br></td></tr>");
        }
        reader1.Close();

        if (FilterTickets == false)
        {
            Response.Write("<tr><td colspan=8 align=center><br><b>No tickets found</b><br><br></td></tr>");
        }

        Response.Write("</table>");

        Response.Write("</form>");
        Response.Write("</body>");
        cn1.Close();
    }

    /// <summary>
    /// Reads the posted form, builds Access date literals from the separate day, month, year, hour
    /// and minute fields, then updates or inserts the ticket row. After that it always adds a log
    /// entry holding the "current action" text and redirects to the list.
    /// </summary>
    public void SubmitTicketBtn(int ID, string TypeSave)
    {
        // Every apostrophe in the problem and action text becomes &#039; before saving, so the
        // stored HTML shows it as a quote when rendered.
        Regex SpecCharReplace = new Regex("'");
        int DayRemind, MonthRemind, YearRemind, DayRedline, MonthRedline, YearRedline, HourRedline, MinuteRedline;
        string TicketCategory, TicketStatus, TicketDateRemind, TicketDateRedline, TicketAssignTo, TicketDateClosed, TicketBy, TicketProblem, TicketAction, CurrentDateString;
        int TicketPriorityLevel;

        //================ извлекаем данные результатов ========================
        // категория
        if (Request["ticket_category"] == null)
        {
            TicketCategory = "";
        }
        else
        {
            TicketCategory = Request["ticket_category"];
        }

        // текущий статус
        if (Request["ticket_status"] == null)
        {
            TicketStatus = "";
        }
        else
        {
            TicketStatus = Request["ticket_status"];
        }

        // проблема
        if (Request["ticket_problem"] == null)
        {
            TicketProblem = "";
        }
        else
        {
            TicketProblem = Request["ticket_problem"];
        }
        TicketProblem = SpecCharReplace.Replace(TicketProblem, "&#039;");

        // действие
        if (Request["ticket_current_action"] == null)
        {
            TicketAction = "";
        }
        else
        {
            TicketAction = Request["ticket_current_action"];
        }
        TicketAction = SpecCharReplace.Replace(TicketAction, "&#039;");

        // Дата напоминания
        if (Request["ticket_day_remind"] == null)
        {
            DayRemind = 0;
        }
        else
        {
            // The values posted by the day lists look like "07", and int.Parse reads them as 7. A
            // non-numeric value throws FormatException, and a missing field leaves 0.
            DayRemind = int.Parse(Request["ticket_day_remind"]);
            if (DayRemind < 0)
                DayRemind = 0;
        }

        if (Request["ticket_month_remind"] == null)
        {
            MonthRemind = 0;
        }
        else
        {
            // The month is later used as an index into MonthNamesShot: 0 gives an empty month
            // name, and a value above 12 throws IndexOutOfRangeException.
            MonthRemind = int.Parse(Request["ticket_month_remind"]);
            if (MonthRemind < 0)
                MonthRemind = 0;
        }

        if (Request["ticket_year_remind"] == null)
        {
            YearRemind = 0;
        }
        else
        {
            YearRemind = int.Parse(Request["ticket_year_remind"]);
            if (YearRemind < 0)
                YearRemind = 0;
        }

        // дата redline
        if (Request["ticket_day_redline"] == null)
        {
            DayRedline = 0;
        }
        else
        {
            DayRedline = int.Parse(Request["ticket_day_redline"]);
            if (DayRedline < 0)
                DayRedline = 0;
        }

        if (Request["ticket_month_redline"] == null)
        {
            MonthRedline = 0;
        }
        else
        {
            MonthRedline = int.Parse(Request["ticket_month_redline"]);
            if (MonthRedline < 0)
                MonthRedline = 0;
        }

        if (Request["ticket_year_redline"] == null)
        {
            YearRedline = 0;
        }
        else
        {
            YearRedline = int.Parse(Request["ticket_year_redline"]);
            if (YearRedline < 0)
                YearRedline = 0;
        }

        if (Request["ticket_hour_redline"] == null)
        {
            HourRedline = 0;
        }
        else
        {
            HourRedline = int.Parse(Request["ticket_hour_redline"]);
            if (HourRedline < 0)
                HourRedline = 0;
        }

        // After this block the parts are joined into Access date literals without zero-padding.
        // Day 7, month 3 and hour 9 minute 5 give "#7-Mar-yyyy 9:5#" for the redline, and the
        // remind literal has no time part.
        if (Request["ticket_minute_redline"] == null)
        {
            MinuteRedline = 0;
        }
        else
        {
            MinuteRedline = int.Parse(Request["ticket_minute_redline"]);
            if (MinuteRedline < 0)
                MinuteRedline = 0;
        }

        // Дата напоминания (в виде строки)
        TicketDateRemind = "#" + Convert.ToString(DayRemind) + "-" + MonthNamesShot[MonthRemind] + "-" + Convert.ToString(YearRemind) + "#";

        // Дата предполагаемого выполнения (в виде строки с описанием формата даты и указанием символа разделителя '#')
        TicketDateRedline = "#" + Convert.ToString(DayRedline) + "-" + MonthNamesShot[MonthRedline] + "-" + Convert.ToString(YearRedline) + " " + Convert.ToString(HourRedline) + ":" + Convert.ToString(MinuteRedline) + "#";

        // Имя пользователя, создавшего тикет
        if (Request["user_login"] == null)
        {
            // tuser is the login chosen in the User Name list. The logged-in identity is stored
            // separately below as the opener and last editor.
            TicketBy = "";
        }
        else
        {
            TicketBy = Request["user_login"];
        }

        // Ответственный
        if (Request["assigned_to_login"] == null)
        {
            TicketAssignTo = "";
        }
        else
        {
            TicketAssignTo = Request["assigned_to_login"];
        }

        // Приоритет
        if (Request["priority_level"] == null)
        {
            TicketPriorityLevel = 0;
        }
        else
        {
            TicketPriorityLevel = int.Parse(Request["priority_level"]);
            if (TicketPriorityLevel < 0)
                TicketPriorityLevel = 0;
        }

        // Дата закрытия
        if (TicketStatus == "closed")
        {
            // The closing date is stamped only when the posted status is "closed". Otherwise it
            // stays empty, so an update leaves tdateclosed unchanged and an insert omits it.
            TicketDateClosed = "#" + Convert.ToString(DateTime.Now.Day) + "-" + MonthNamesShot[DateTime.Now.Month] + "-" + Convert.ToString(DateTime.Now.Year) + " " + Convert.ToString(DateTime.Now.Hour) + ":" + Convert.ToString(DateTime.Now.Minute) + "#";
        }
        else
        {
            TicketDateClosed = "";
        }

        cn1 = new OleDbConnection(myConn1);
        cn1.Open();

        // For an edit, tdatelastedit is set to now and every editable field is rewritten. The row
        // is chosen by the posted hidden id.
        if (TypeSave == "saveeditedticket")
        {
            // Дата последнего действия (в виде строки с описанием формата даты и указанием символа разделителя '#')
            CurrentDateString = "#" + Convert.ToString(DateTime.Now.Day) + "-" + MonthNamesShot[DateTime.Now.Month] + "-" + Convert.ToString(DateTime.Now.Year) + " " + Convert.ToString(DateTime.Now.Hour) + ":" + Convert.ToString(DateTime.Now.Minute) + "#";

            // The date literals and the priority are written into the SQL text, while the text
            // fields use ? placeholders. OleDb binds placeholders by position, so the parameters
            // added below must follow the order of the ? marks.
            myQuery1 = "UPDATE tbl_tickets SET tcategory=?, tstatus=?, tproblem=?, tdatelastedit=" + CurrentDateString + ", tdateremind=" + TicketDateRemind + ", tdateredline=" + TicketDateRedline + ", assignto=?, tuser=?, tlasteditperson=?, tprior=" + Convert.ToString(TicketPriorityLevel);
            if (TicketDateClosed.Length > 0)
            {
                myQuery1 += ", tdateclosed=" + TicketDateClosed;
            }
            myQuery1 += " WHERE id=" + Convert.ToString(ID);
        }
        else if (TypeSave == "savenewticket")
        {
            // Получаем ID нового тикета (1 для первого: id 0 открывает форму нового тикета)
            ID = 1;
            // MAX(id) is null on an empty table, in which case ID keeps the value 1 set above.
            // Otherwise the new id is one more than the largest.
            myQuery1 = "SELECT MAX(id) FROM tbl_tickets";
            cmd1 = new OleDbCommand(myQuery1, cn1);
            reader1 = cmd1.ExecuteReader();
            if (reader1.HasRows == true)
            {
                reader1.Read();
                if (reader1.IsDBNull(0) == false)
                {
                    ID = reader1.GetInt32(0);
                    ID = ID + 1;
                }
            }
            reader1.Close();

            myQuery1 = "INSERT INTO tbl_tickets (id, tcategory, tstatus, tproblem, tdateredline, tdateremind, assignto, tperson, tuser, tlasteditperson, tprior";
            if (TicketDateClosed.Length > 0)
            {
                myQuery1 += ", tdateclosed";
            }
            // The placeholders come in this order: category, status, problem, then assignto,
            // tperson, tuser and tlasteditperson after the literal dates and before the priority.
            myQuery1 = myQuery1 + ") VALUES (" + Convert.ToString(ID) + ", ?, ?, ?, " + TicketDateRedline + ", " + TicketDateRemind + ", ?, ?, ?, ?, " + Convert.ToString(TicketPriorityLevel);
            if (TicketDateClosed.Length > 0)
            {
                myQuery1 = myQuery1 + ", " + TicketDateClosed;
            }
            myQuery1 += ")";
        }

        cmd1 = new OleDbCommand(myQuery1, cn1);
        if (TypeSave == "saveeditedticket")
        {
            // These follow the UPDATE's ? order: category, status, problem, assignee, user, then
            // the current identity as last editor. The names given to the parameters do not affect
            // binding.
            cmd1.Parameters.Add(new OleDbParameter("@tcategory", TicketCategory));
            cmd1.Parameters.Add(new OleDbParameter("@tstatus", TicketStatus));
            cmd1.Parameters.Add(new OleDbParameter("@tproblem", TicketProblem));
            cmd1.Parameters.Add(new OleDbParameter("@assignto", TicketAssignTo));
            cmd1.Parameters.Add(new OleDbParameter("@tuser", TicketBy));
            cmd1.Parameters.Add(new OleDbParameter("@tlasteditperson", HttpContext.Current.User.Identity.Name));
        }
        else if (TypeSave == "savenewticket")
        {
            // The new ticket stores the current identity both as opener (tperson) and as last
            // editor, while tuser is the login chosen in the form.
            cmd1.Parameters.Add(new OleDbParameter("@tcategory", TicketCategory));
            cmd1.Parameters.Add(new OleDbParameter("@tstatus", TicketStatus));
            cmd1.Parameters.Add(new OleDbParameter("@tproblem", TicketProblem));
            cmd1.Parameters.Add(new OleDbParameter("@assignto", TicketAssignTo));
            cmd1.Parameters.Add(new OleDbParameter("@tperson", HttpContext.Current.User.Identity.Name));
            cmd1.Parameters.Add(new OleDbParameter("@tuser", TicketBy));
            cmd1.Parameters.Add(new OleDbParameter("@tlasteditperson", HttpContext.Current.User.Identity.Name));
        }
        cmd1.ExecuteNonQuery();

        // Записываем действие в лог
        myQuery1 = "INSERT INTO tbl_ticketscomments (ticketid, twhat, twho) VALUES (" + Convert.ToString(ID) + ", ?, ?)";
        // A log row is added on every save, even when the action editor was left empty. For a new
        // ticket it uses the id computed above.
        cmd1 = new OleDbCommand(myQuery1, cn1);
        cmd1.Parameters.Add(new OleDbParameter("@twhat", TicketAction));
        cmd1.Parameters.Add(new OleDbParameter("@twho", HttpContext.Current.User.Identity.Name));
        cmd1.ExecuteNonQuery();

        // The connection is closed before the redirect, because Response.Redirect ends the
        // request.
        cn1.Close();

        // Вернёмся в список тикетов
        Response.Redirect(ScriptSelfName + "?act=listtickets");
        // Response.Redirect sends the browser back to the list; the form's _parent target means
        // the whole frameset is replaced.
        return;
    }
}
