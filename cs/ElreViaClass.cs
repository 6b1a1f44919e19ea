/*
 * Serves a booking web page for shared resources and for places in event time slots, writing all
 * of its HTML straight to the response. Page_Load reads the act and id request values and hands
 * off to one display method or one submit method; any other act shows a collapsible menu built
 * from the group tables. Display methods read a chosen day from posted date fields, query the
 * database through up to four connections held in fields, and write forms whose act values send
 * the next request back through Page_Load. Submit methods check a requested slot against working
 * hours, validity dates and existing bookings, insert a row when the slot is free, and redirect to
 * the view named by the redirect value.
 */
using System;
using System.Data.OleDb;
using System.Linq;
using System.Web;
using Microsoft.VisualBasic;

/// <summary>
/// Connection, command, query and reader fields are scratch slots that each method reassigns, not
/// state passed between methods. Every method opens the connections it needs before using them and
/// closes them before it returns. Loop counters and lookup tables are also fields and are shared by
/// all methods.
/// </summary>
public class ElreViaClass : System.Web.UI.Page
{
    /// <summary>
    /// Four connections to the same database let readers nest. An open reader keeps its connection
    /// busy until it is closed, so each inner query level (groups, items, bookings, employee names)
    /// runs on the next numbered connection.
    /// </summary>
    OleDbConnection cn1;
    OleDbConnection cn2;
    OleDbConnection cn3;
    OleDbConnection cn4;
    /// <summary>
    /// Each command and query string pairs with the connection of the same number. They are
    /// overwritten on every query, so a value is only meaningful right after it has been assigned.
    /// </summary>
    OleDbCommand cmd1;
    OleDbCommand cmd2;
    OleDbCommand cmd3;
    OleDbCommand cmd4;
    string myQuery1;
    string myQuery2;
    string myQuery3;
    string myQuery4;
    /// <summary>
    /// Each method closes its readers explicitly, innermost first, before the same slot is reused.
    /// A reader left open would block its connection for the next query on it.
    /// </summary>
    OleDbDataReader reader1;
    OleDbDataReader reader2;
    OleDbDataReader reader3;
    OleDbDataReader reader4;
    /// <summary>
    /// Page_Load fills all four connection strings from the same setting, and every method opens
    /// its connections from them. That assignment therefore has to happen before any display or
    /// submit method runs.
    /// </summary>
    string myConn1;
    string myConn2;
    string myConn3;
    string myConn4;

    /// <summary>
    /// Page name used in every form action, link and redirect, so each request comes back to this
    /// class. It has to match the name the page is served under.
    /// </summary>
    String ScriptSelfName = "elrevia.aspx";
    /// <summary>
    /// Loop counters shared across methods. DisplayMainMenu and the resource display methods
    /// declare locals with the same names. The event views and the multi-day loop of the resource
    /// submit method use these fields.
    /// </summary>
    int i;
    int j;
    /// <summary>
    /// Bar height in pixels for the availability charts. Hour ticks are drawn at a third of it, 20
    /// / 3 ≈ 6.67, which is written as a fractional height attribute.
    /// </summary>
    int h = 20;

    /// <summary>
    /// Lookup tables keep a blank at index 0 so that 1-based day, month and option loops can index
    /// them directly. DayOfMonth[i] is i padded to two digits, so index 5 gives 05.
    /// </summary>
    String[] DayOfMonth = new String[32]{"","01","02","03","04","05","06","07","08","09",
    "10","11","12","13","14","15","16","17","18","19","20","21","22","23","24","25","26","27","28","29","30","31"};
    /// <summary>
    /// Full month names label the month options, while the option values are the month numbers 1 to
    /// 12 that the handlers parse back.
    /// </summary>
    String[] MonthNames = new String[13] {"","January","February","March","April","May","June",
    "July","August","September","October","November","December"};
    /// <summary>
    /// Index 0 is blank, followed by eleven years running from five years before to five years
    /// after the current year. The list is fixed when the page object is created. The year selects
    /// loop over indexes 1 to 11, so a posted year outside that span is accepted but shown with
    /// nothing preselected.
    /// </summary>
    String[] Years = new[] { "" }.Concat(Enumerable.Range(DateTime.Today.Year - 5, 11).Select(y => y.ToString())).ToArray();
    /// <summary>
    /// Index i holds hour i-1 as two digits, so a loop from WorkHourFrom+1 to WorkHourTo+1 lists
    /// hours WorkHourFrom through WorkHourTo. Index 24 holds 23, so a closing hour of 24 or more
    /// would index past the end of the array.
    /// </summary>
    String[] Hours = new String[25]{"","00","01","02","03","04","05","06","07","08","09",
    		"10","11","12","13","14","15","16","17","18","19","20","21","22","23"};
    /// <summary>
    /// Five-minute steps, with index 1 holding 00 and index 12 holding 55. A working-hours minute
    /// that is not a multiple of five leaves no minute option preselected.
    /// </summary>
    String[] Minutes = new String[13]{"","00","05","10","15","20","25","30","35","40","45","50","55"};
    /// <summary>
    /// Abbreviated month names build the d-Mon-yyyy text used both for the #...# date literals in
    /// SQL and for DateTime parsing. A month index has to be 1 to 12 for the result to be a real
    /// date.
    /// </summary>
    String[] MonthNamesShot = new String[13] { "","Jan","Feb", "Mar", "Apr", "May", "Jun", "Jul", "Aug", "Sep", "Oct", "Nov", "Dec" };
    /// <summary>
    /// Indexed by (int)DayOfWeek, where Sunday is 0, to label the day rows of the single-resource
    /// view.
    /// </summary>
    String[] DayOfWeekNamesShot = new String[7] { "Su", "Mo", "Tu", "We", "Th", "Fr", "Sa" };
    /// <summary>
    /// Indexed by (int)DayOfWeek to build the event weekday column name, such as isMonday on a
    /// Monday.
    /// </summary>
    String[] DayOfWeekNamesFull = new String[7] { "Sunday", "Monday", "Tuesday", "Wednesday", "Thursday", "Friday", "Saturday" };

    /// <summary>
    /// HTML-encodes a value, except for the exact placeholder &amp;nbsp;. The submit methods store
    /// that placeholder when a title, comment or person is missing. Passing it through unencoded
    /// makes it render as a space instead of showing as literal text in tooltips.
    /// </summary>
    private static String HtmlText(String value)
    {
        if (String.Compare(value, "&nbsp;") == 0)
        {
            return value;
        }
        return HttpUtility.HtmlEncode(value);
    }

    /// <summary>
    /// Request[...] searches the query string, form, cookies and server variables, so the same act
    /// and id pair works from links and from posted forms. A non-numeric id makes int.Parse throw,
    /// and a negative id is clamped to 0.
    /// </summary>
    public void Page_Load(Object Sender, EventArgs E)
    {
        // The same configured string is copied into all four slots. The nested queries need
        // separate connections, but they all read one database.
        myConn1 = System.Configuration.ConfigurationSettings.AppSettings["ConnectionString"];
        myConn2 = myConn1;
        myConn3 = myConn1;
        myConn4 = myConn1;

        String Action;
        int WorkPlaceID;
        String Redirect = "";

        if (Request["act"] != null)
        {
            Action = Request["act"];
        }
        else
        {
            Action = "";
        }

        if (Request["id"] != null)
        {
            WorkPlaceID = int.Parse(Request["id"]);
            if (WorkPlaceID < 0)
            {
                WorkPlaceID = 0;
            }
        }
        else
        {
            WorkPlaceID = 0;
        }

        // Names the view a submit method returns to after a successful booking. The display
        // actions ignore it.
        if (Request["redirect"] != null)
        {
            Redirect = Request["redirect"];
        }

        // String.Compare is case-sensitive here, so act values must match exactly the spellings
        // the forms and links write. Anything unmatched, including a missing act, falls through to
        // the menu.
        if (String.Compare(Action, "viewresourcegroup") == 0)
        {
            DisplayResourceGroup(WorkPlaceID);
        }
        else if (String.Compare(Action, "viewresource") == 0)
        {
            DisplayResource(WorkPlaceID);
        }
        else if (String.Compare(Action, "submitnewresourcereservation") == 0)
        {
            // ID is the group id for resource bookings. The resource itself arrives separately as
            // resource_id.
            SubmitNewReservationResourceBtn(WorkPlaceID, Redirect);
        }
        else if (String.Compare(Action, "vieweventgroup") == 0)
        {
            DisplayEventsGroup(WorkPlaceID);
        }
        else if (String.Compare(Action, "viewevent") == 0)
        {
            DisplayEvent(WorkPlaceID);
        }
        else if (String.Compare(Action, "bookevent") == 0)
        {
            // ID is the event id taken from a free-place link. The interval and the date arrive as
            // separate query values.
            SubmitNewReservationEventBtn(WorkPlaceID, Redirect);
        }
        else
        {
            DisplayMainMenu();
        }
    }

    /// <summary>
    /// Builds a two-level tree in memory, first resource groups with their resources and then event
    /// groups with their events. Connector images are then patched with right-to-left regex
    /// replacements so that each branch ends correctly. The markup is written out afterwards,
    /// followed by a script that hides every group div so the tree starts collapsed.
    /// </summary>
    public void DisplayMainMenu()
    {
        // The local i counts groups across both sections, so only the very first group of the
        // whole menu gets TopPlus. The local j counts the events of the current event group.
        int i = 0;
        int j = 0;
        String ScriptsAll = "";
        String ScriptsByContents = "";

        // cn1 carries the group reader through each whole loop, while cn2 runs each group's item
        // query. Both connections stay open until the tree is finished.
        cn1 = new OleDbConnection(myConn1);
        cn1.Open();

        cn2 = new OleDbConnection(myConn2);
        cn2.Open();

        // Only visible groups that are not deleted are listed, sorted by name.
        myQuery1 = "SELECT id, resourcegroupname, resourcegroupdescription FROM tbl_resourcesgroups WHERE isvisible=TRUE AND isdeleted=FALSE " +
                   "ORDER BY resourcegroupname ASC";

        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();

        if (reader1.HasRows)
        {
            ScriptsAll = ScriptsAll + "<table BORDER=0 cellspacing=0 cellpadding=0>";

            while (reader1.Read())
            {
                i++;
                ScriptsAll = ScriptsAll + "<tr><td>";

                // The first anchor only toggles the child div by passing the div's id to Toggle,
                // which the browser resolves as a global element name. The second anchor navigates
                // to the group view.
                ScriptsAll = ScriptsAll + "<a onMouseOver=\"this.style.backgroundColor='#E4E9F4';\" " +
                                        "onMouseOut=\"this.style.backgroundColor='#FFFFFF';\" " +
                                        "class=\"mainmenu\" style=\"cursor:hand\" " +
                                        "OnClick='Toggle(resourcegroup" + Convert.ToString(reader1.GetInt32(0)) + ")'>";

                // The first row overall gets the top plus icon. Later rows get the middle plus
                // icon, which the replacements below may turn into a cross connector or a closing
                // plus.
                if (i == 1)
                {
                    ScriptsAll = ScriptsAll + "<img src=\"img/booking/TopPlus.gif\" align=\"absmiddle\" border=0>";
                }
                else
                {
                    ScriptsAll = ScriptsAll + "<img src=\"img/booking/MiddlePlus.gif\" align=\"absmiddle\" border=0>";
                }

                ScriptsAll = ScriptsAll + "</a>";

                ScriptsAll = ScriptsAll + "<a href=\"" + ScriptSelfName + "?act=viewresourcegroup&id=" + Convert.ToString(reader1.GetInt32(0)) + "\" " +
                                        "onMouseOver=\"this.style.backgroundColor='#E4E9F4';\" " +
                                        "onMouseOut=\"this.style.backgroundColor='#FFFFFF';\" " +
                                        "class=\"mainmenu\" style=\"cursor:hand\">";
                ScriptsAll = ScriptsAll + reader1.GetString(1);
                ScriptsAll = ScriptsAll + "</a>";

                // The description is shown in parentheses only when it is not empty.
                if (String.Compare(reader1.GetString(2), "") != 0)
                {
                    ScriptsAll = ScriptsAll + " <font style=\"font-family: Verdana, Arial, Helvetica, sans-serif; font-size: 12px; text-decoration: none; font-weight: normal; color: #000000;\">(" + reader1.GetString(2) + ")</font>";
                }

                // This div wraps the group's child rows. Its id, resourcegroupN, is the name that
                // Toggle and the hiding script refer to.
                ScriptsAll = ScriptsAll + "</a>" + "<div id=\"resourcegroup" + Convert.ToString(reader1.GetInt32(0)) + "\"" +
                                         " name=\"resourcegroup" + Convert.ToString(reader1.GetInt32(0)) + "\">";

                // The group id comes from the reader as an integer, so the spliced filter is
                // numeric. Child items are listed alphabetically.
                myQuery2 = "SELECT id, resourcename, resourcedescription FROM tbl_resources" +
                           " WHERE groupid=" + Convert.ToString(reader1.GetInt32(0)) + " AND isvisible=TRUE AND isdeleted=FALSE " +
                           "ORDER BY resourcename ASC";

                // Runs on cn2 because reader1 still holds cn1 open.
                cmd2 = new OleDbCommand(myQuery2, cn2);
                reader2 = cmd2.ExecuteReader();

                if (reader2.HasRows)
                {
                    ScriptsAll = ScriptsAll + "\r\n<table BORDER=0 cellspacing=0 cellpadding=0>\r\n";
                    while (reader2.Read())
                    {
                        ScriptsAll = ScriptsAll + "<tr><td>";
                        // Each child row starts with a vertical trunk image. The final rewrite of
                        // the method may turn the trunk images of the last event group into
                        // blanks.
                        ScriptsAll = ScriptsAll + "<img src=\"img/booking/MiddleLine.gif\" align=\"absmiddle\">";

                        ScriptsAll = ScriptsAll + "<a href=\"" + ScriptSelfName + "?act=viewresource&id=" + Convert.ToString(reader2.GetInt32(0)) +
                                                "\" onMouseOver=\"this.style.backgroundColor='#E4E9F4';\" " +
                                                "onMouseOut=\"this.style.backgroundColor='#FFFFFF';\" " +
                                                "class=\"mainmenu\" style=\"cursor:hand\">";
                        ScriptsAll = ScriptsAll + "<img src=\"img/booking/MiddleCrossLine.gif\" align=\"absmiddle\" border=0>" + reader2.GetString(1);
                        ScriptsAll = ScriptsAll + "</a>";

                        if (String.Compare(reader2.GetString(2), "") != 0)
                        {
                            ScriptsAll = ScriptsAll + " <font style=\"font-family: Verdana, Arial, Helvetica, sans-serif; font-size: 12px; text-decoration: none; font-weight: normal; color: #000000;\">(" + reader2.GetString(2) + ")</font>";
                        }

                        ScriptsAll = ScriptsAll + "</a></td></tr>\r\n";
                    }
                    ScriptsAll = ScriptsAll + "</table>\r\n";

                    // RightToLeft with a count of 1 replaces only the last match in the whole
                    // string built so far. That match is the cross connector of this group's last
                    // child, and it becomes an end-of-branch image. Example: with children A, B
                    // and C, only C's MiddleCrossLine turns into BottomLine.
                    System.Text.RegularExpressions.Regex ToReplace = new System.Text.RegularExpressions.Regex("MiddleCrossLine.gif",
                        System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.RightToLeft);
                    ScriptsAll = ToReplace.Replace(ScriptsAll, "BottomLine.gif", 1);
                }
                else
                {
                    // A group with no children has its own middle plus icon, the last MiddlePlus
                    // in the string, swapped for a cross connector so it shows no expander. When
                    // this group carries TopPlus instead, the string has no MiddlePlus yet and
                    // nothing changes.
                    System.Text.RegularExpressions.Regex ToReplace = new System.Text.RegularExpressions.Regex("MiddlePlus.gif",
                        System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.RightToLeft);
                    ScriptsAll = ToReplace.Replace(ScriptsAll, "MiddleCrossLine.gif", 1);
                }

                // Closing reader2 frees cn2 for the next group's child query.
                reader2.Close();

                // Each group adds one line to a script that runs after the markup and hides that
                // group's div.
                ScriptsByContents = ScriptsByContents + "resourcegroup" + Convert.ToString(reader1.GetInt32(0)) + ".style.display = 'none';\r\n";

                ScriptsAll = ScriptsAll + "</div></td></tr>\r\n";
            }

            ScriptsAll = ScriptsAll + "</table>\r\n";
        }
        reader1.Close();

        // cn1 is reused for the event groups once the resource-group reader has been closed. The
        // counter i keeps running, so event groups use MiddlePlus unless no resource group was
        // listed.
        myQuery1 = "SELECT id, eventgroupname, eventgroupdescription FROM tbl_eventsgroups WHERE isvisible=TRUE AND isdeleted=FALSE " +
                   "ORDER BY eventgroupname ASC";

        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();

        if (reader1.HasRows)
        {
            ScriptsAll = ScriptsAll + "<table BORDER=0 cellspacing=0 cellpadding=0>";
            while (reader1.Read())
            {
                i++;
                j = 0;   // the connector lines end under the last group's events only
                ScriptsAll = ScriptsAll + "<tr><td>";

                ScriptsAll = ScriptsAll + "<a onMouseOver=\"this.style.backgroundColor='#E4E9F4';\" onMouseOut=\"this.style.backgroundColor='#FFFFFF';\" " +
                                        "class=\"mainmenu\" style=\"cursor:hand\" OnClick='Toggle(eventgroup" + Convert.ToString(reader1.GetInt32(0)) + ")'>";
                if (i == 1)
                {
                    ScriptsAll = ScriptsAll + "<img src=\"img/booking/TopPlus.gif\" align=\"absmiddle\" border=0>";
                }
                else
                {
                    ScriptsAll = ScriptsAll + "<img src=\"img/booking/MiddlePlus.gif\" align=\"absmiddle\" border=0>";
                }

                ScriptsAll = ScriptsAll + "</a>";

                ScriptsAll = ScriptsAll + "<a href=\"" + ScriptSelfName + "?act=vieweventgroup&id=" + Convert.ToString(reader1.GetInt32(0)) + "\" " +
                                        "onMouseOver=\"this.style.backgroundColor='#E4E9F4';\" onMouseOut=\"this.style.backgroundColor='#FFFFFF';\" " +
                                        "class=\"mainmenu\" style=\"cursor:hand\">";
                ScriptsAll = ScriptsAll + reader1.GetString(1);
                ScriptsAll = ScriptsAll + "</a>";

                if (String.Compare(reader1.GetString(2), "") != 0)
                {
                    ScriptsAll = ScriptsAll + " <font style=\"font-family: Verdana, Arial, Helvetica, sans-serif; font-size: 12px; text-decoration: none; font-weight: normal; color: #000000;\">(" + reader1.GetString(2) + ")</font>";
                }

                ScriptsAll = ScriptsAll + "</a>" + "<div id=\"eventgroup" + Convert.ToString(reader1.GetInt32(0)) + "\"" +
                                         " name=\"eventgroup" + Convert.ToString(reader1.GetInt32(0)) + "\">";

                myQuery2 = "SELECT id, eventname, eventdescription FROM tbl_events" +
                           " WHERE groupid=" + Convert.ToString(reader1.GetInt32(0)) + " AND isvisible=TRUE AND isdeleted=FALSE " +
                           "ORDER BY eventname ASC";

                // Event children are read on cn2, the same way resource children are.
                cmd2 = new OleDbCommand(myQuery2, cn2);
                reader2 = cmd2.ExecuteReader();

                if (reader2.HasRows)
                {
                    ScriptsAll = ScriptsAll + "\r\n<table BORDER=0 cellspacing=0 cellpadding=0>\r\n";
                    while (reader2.Read())
                    {
                        // After the loop, j holds the number of events in the last event group
                        // listed, which the final replacement uses.
                        j++;
                        ScriptsAll = ScriptsAll + "<tr><td>";
                        ScriptsAll = ScriptsAll + "<img src=\"img/booking/MiddleLine.gif\" align=\"absmiddle\">";

                        ScriptsAll = ScriptsAll + "<a href=\"" + ScriptSelfName + "?act=viewevent&id=" + Convert.ToString(reader2.GetInt32(0)) +
                                                "\" onMouseOver=\"this.style.backgroundColor='#E4E9F4';\" " +
                                                "onMouseOut=\"this.style.backgroundColor='#FFFFFF';\" " +
                                                "class=\"mainmenu\" style=\"cursor:hand\">";
                        ScriptsAll = ScriptsAll + "<img src=\"img/booking/MiddleCrossLine.gif\" align=\"absmiddle\" border=0>" + reader2.GetString(1);
                        ScriptsAll = ScriptsAll + "</a>";

                        if (String.Compare(reader2.GetString(2), "") != 0)
                        {
                            ScriptsAll = ScriptsAll + " <font style=\"font-family: Verdana, Arial, Helvetica, sans-serif; font-size: 12px; text-decoration: none; font-weight: normal; color: #000000;\">(" + reader2.GetString(2) + ")</font>";
                        }

                        ScriptsAll = ScriptsAll + "</a></td></tr>\r\n";
                    }
                    ScriptsAll = ScriptsAll + "</table>\r\n";

                    System.Text.RegularExpressions.Regex ToReplace = new System.Text.RegularExpressions.Regex("MiddleCrossLine.gif",
                        System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.RightToLeft);
                    ScriptsAll = ToReplace.Replace(ScriptsAll, "BottomLine.gif", 1);
                }
                else
                {
                    System.Text.RegularExpressions.Regex ToReplace = new System.Text.RegularExpressions.Regex("MiddlePlus.gif",
                        System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.RightToLeft);
                    ScriptsAll = ToReplace.Replace(ScriptsAll, "MiddleCrossLine.gif", 1);
                }

                reader2.Close();

                // The event group divs are hidden at load by the same kind of script line as the
                // resource groups.
                ScriptsByContents = ScriptsByContents + "eventgroup" + Convert.ToString(reader1.GetInt32(0)) + ".style.display = 'none';\r\n";

                ScriptsAll = ScriptsAll + "</div></td></tr>\r\n";
            }

            ScriptsAll = ScriptsAll + "</table>\r\n";

            {
                // Once all groups are written, the last remaining MiddlePlus, normally the icon of
                // the final group, becomes a closing plus so the trunk ends there. This block runs
                // only when at least one event group was listed.
                System.Text.RegularExpressions.Regex ToReplace = new System.Text.RegularExpressions.Regex("MiddlePlus.gif",
                    System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.RightToLeft);
                ScriptsAll = ToReplace.Replace(ScriptsAll, "BottomPlus.gif", 1);
            }
            {
                // Replaces the last j trunk images with blanks, because no trunk continues below
                // the final group. Example: if the last event group has 3 events, those 3
                // MiddleLine images become WhiteSpace while the earlier groups keep theirs. When j
                // is 0, no replacement is made.
                System.Text.RegularExpressions.Regex ToReplace = new System.Text.RegularExpressions.Regex("MiddleLine.gif",
                    System.Text.RegularExpressions.RegexOptions.IgnoreCase | System.Text.RegularExpressions.RegexOptions.RightToLeft);
                ScriptsAll = ToReplace.Replace(ScriptsAll, "WhiteSpace.gif", j);
            }
        }
        reader1.Close();

        // Both connections close before any output, since the tree is fully built in memory first.
        cn2.Close();
        cn1.Close();

        Response.Write("<html><head>");
        Response.Write("<meta http-equiv=\"Content-Type\" content=\"text/html; charset=windows-1251\">");
        Response.Write("<meta http-equiv=\"Pragma\" content=\"no-cache\">");
        Response.Write("<title>IOS - Menu Booking</title>");

        Response.Write("<style type=\"text/css\">");
        Response.Write(".mainmenu {");
        Response.Write("	font-family: Verdana, Arial, Helvetica, sans-serif;");
        Response.Write("	font-size: 14px;");
        Response.Write("	text-decoration: none;");
        Response.Write("	font-weight: bold;");
        Response.Write("	color: #0d3587;");
        Response.Write("}");
        Response.Write("</style>");
        Response.Write("</head>");

        // The onload handler sets the height of an element named central_frame in the top window
        // to this page's height plus 40 pixels. The page therefore expects to be shown inside that
        // frame.
        Response.Write("<body marginLeft=0 marginTop=0 marginHeight=0 onload=\"top.document.getElementById('central_frame').style.height=document.body.scrollHeight+40;\">");
        Response.Write("<script LANGUAGE=\"JavaScript\">");
        // Toggle switches a node between hidden and its default display. It is the client function
        // the plus anchors call.
        Response.Write("	function Toggle(node) {");
        Response.Write("		if (node.style.display == 'none') {");
        Response.Write("			node.style.display = '';");
        Response.Write("		}");
        Response.Write("		else {");
        Response.Write("			node.style.display = 'none';");
        Response.Write("		}");
        Response.Write("	}");

        Response.Write("\tfunction emptyfunction() {}");

        Response.Write("</script>");
        Response.Write("<table align=center width=700 cellspacing=0 cellpadding=0>");
        Response.Write("<tr><td valign=top align=left>");
        Response.Write("	<img src=\"img/booking/bg1-booking.gif\"><br>");
        Response.Write("	<img src=\"img/booking/WhiteSpace.gif\" width=225 height=1>");
        Response.Write("</td><td valign=top align=left width=100%>");
        Response.Write("	<img src=\"img/booking/bg12-booking.gif\"><br><br>");

        Response.Write("<table align=center width=100% cellspacing=0 cellpadding=0>");
        Response.Write("<tr><td>");
        // ScriptsAll goes inside the layout table, and the hiding script is written only after it.
        // The script refers to the group divs by id, so the divs must already exist when it runs.
        Response.Write(ScriptsAll);
        Response.Write("</td></tr></table>");

        Response.Write("</td></tr></table>");
        Response.Write("<script LANGUAGE=\"JavaScript\">");
        Response.Write(ScriptsByContents);
        Response.Write("</script>");
        Response.Write("</body>");
        Response.Write("</html>");
    }

    /// <summary>
    /// Shows a one-day availability chart for every visible resource of a group whose validity
    /// range covers the chosen day, then day navigation and a booking form. The day defaults to
    /// today and is replaced by posted resourcebusy_* fields. The group's working hours set both
    /// the chart scale and the time choices offered in the form.
    /// </summary>
    public void DisplayResourceGroup(int ID)
    {
        int HourHeight;
        int FirstHour = 0;
        int i;

        int ReservationDay = 0;
        int ReservationMonth = 0;
        int ReservationYear = 0;

        int BookingDay = 0;
        int BookingMonth = 0;
        int BookingYear = 0;

        int WorkHourTo = 0;
        int WorkMinuteTo = 0;
        int WorkHourFrom = 0;
        int WorkMinuteFrom = 0;

        int FreeHourFrom = 0;
        int FreeMinuteFrom = 0;

        // Today is split into day, month and year by formatting and parsing each part. The
        // Booking* copies provide the default end date for the Till selects.
        ReservationDay = int.Parse(DateTime.Today.ToString("dd"));
        ReservationMonth = int.Parse(DateTime.Today.ToString("MM"));
        ReservationYear = int.Parse(DateTime.Today.ToString("yyyy"));

        BookingDay = int.Parse(DateTime.Today.ToString("dd"));
        BookingMonth = int.Parse(DateTime.Today.ToString("MM"));
        BookingYear = int.Parse(DateTime.Today.ToString("yyyy"));

        HourHeight = 0;

        int colspan;
        String BookingDescription;
        String BookingMinute_str;
        String BookingMinuteEnd_str;

        colspan = 0;
        BookingDescription = "";

        // cn1 reads the group and its resources, cn2 the bookings of each resource, and cn3 the
        // employee name of each booking, matching the three reader levels.
        cn1 = new OleDbConnection(myConn1);
        cn1.Open();

        cn2 = new OleDbConnection(myConn2);
        cn2.Open();

        cn3 = new OleDbConnection(myConn3);
        cn3.Open();

        // Posted date parts override today. Non-numeric text makes int.Parse throw, and negative
        // values become 0. Day and month are not range-checked here, so an out-of-range month
        // fails later when MonthNamesShot is indexed or the date text is parsed.
        if (Request["resourcebusy_day_from"] != null)
        {
            ReservationDay = int.Parse(Request["resourcebusy_day_from"]);
            if (ReservationDay < 0)
            {
                ReservationDay = 0;
            }

            // The end date of the Till selects follows the chosen start date, so the form opens
            // with a one-day range.
            BookingDay = ReservationDay;
        }

        if (Request["resourcebusy_month_from"] != null)
        {
            ReservationMonth = int.Parse(Request["resourcebusy_month_from"]);
            if (ReservationMonth < 0)
            {
                ReservationMonth = 0;
            }

            BookingMonth = ReservationMonth;
        }

        if (Request["resourcebusy_year_from"] != null)
        {
            ReservationYear = int.Parse(Request["resourcebusy_year_from"]);
            if (ReservationYear < 0)
            {
                ReservationYear = 0;
            }

            BookingYear = ReservationYear;
        }



        Response.Write("<html><head>");
        Response.Write("<meta http-equiv=\"Content-Type\" content=\"text/html; charset=windows-1251\">");
        Response.Write("<meta http-equiv=\"Pragma\" content=\"no-cache\">");
        Response.Write("<title>IOS - Booking</title>");
        Response.Write("</head>");

        Response.Write("<body marginLeft=0 marginTop=0 marginHeight=0 onload=\"top.document.getElementById('central_frame').style.height=document.body.scrollHeight+40;\">");
        Response.Write("<table align=center width=780 cellspacing=0 cellpadding=0>");
        Response.Write("<tr><td valign=top align=left>");

        // This form posts back the same act and id with the selected day, so the page redraws for
        // that date.
        Response.Write("<form name=\"selectdatebooking\" action=\"" + ScriptSelfName + "\"  method=\"post\">" +
                       "    <input type=hidden name=\"act\" value=\"viewresourcegroup\">" +
                       "    <input type=hidden name=\"id\" value=\"" + Convert.ToString(ID) + "\">");

        Response.Write("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width1=\"100%\">" +
                       "  <tr>" +
                       "  <td>" +
                       "<select id=\"resourcebusy_day_from\" name=\"resourcebusy_day_from\">");
        for (i = 1; i <= 31; i++)
        {
            Response.Write("<option value=\"" + DayOfMonth[i] + "\"");
            if (i == ReservationDay)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + DayOfMonth[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"resourcebusy_month_from\" name=\"resourcebusy_month_from\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Convert.ToString(i) + "\"");
            if (i == ReservationMonth)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + MonthNames[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"resourcebusy_year_from\" name=\"resourcebusy_year_from\">");
        // Years[i] is converted to double to compare it with the integer year. The loop starts at
        // 1, so the blank entry is never converted.
        for (i = 1; i <= 11; i++)
        {
            Response.Write("<option value=\"" + Years[i] + "\"");
            if (Convert.ToDouble(Years[i]) == ReservationYear)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Years[i] + "</option>");
        }
        Response.Write("</select> ");

        Response.Write("<input type=\"submit\" value=\"Show Reservations\"></td></tr>" +
                       "</table>" +
                       "</form>");

        // Reads the group's working window, using only the first row. A null column leaves the
        // matching Work value at its default of 0.
        myQuery1 = "SELECT resourcegrouptimehourfrom, resourcegrouptimeminutefrom, resourcegrouptimehourto, resourcegrouptimeminuteto FROM tbl_resourcesgroups WHERE id=" +
                   Convert.ToString(ID) + " AND isvisible=TRUE AND isdeleted=FALSE ORDER BY resourcegrouptimehourfrom, resourcegrouptimeminutefrom ASC";

        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();

        if (reader1.HasRows)
        {
            reader1.Read();
            if (!reader1.IsDBNull(0))
            {
                WorkHourFrom = reader1.GetInt32(0);
            }
            if (!reader1.IsDBNull(1))
            {
                WorkMinuteFrom = reader1.GetInt32(1);
            }
            if (!reader1.IsDBNull(2))
            {
                WorkHourTo = reader1.GetInt32(2);
            }
            if (!reader1.IsDBNull(3))
            {
                WorkMinuteTo = reader1.GetInt32(3);
            }

            Response.Write("<table border=0 cellspacing=0 cellpadding=0>\r\n");

            // Scales the chart so that the working hours span about 600 pixels, as HourHeight =
            // round(600 / (hourTo - hourFrom)). Example: 9 to 18 gives 600 / 9 = 66.67, rounded to
            // 67, and decimal.Round uses banker's rounding at .5. The raw columns are read here,
            // so equal hours make the quotient infinite and the decimal constructor throw.
            HourHeight = int.Parse(Convert.ToString(decimal.Round(new decimal(600d / (reader1.GetInt32(2) - reader1.GetInt32(0))), 0)));
            Response.Write("<tr>\r\n");

            Response.Write("<td nowrap align=right><b>Resource\\Time</b></td>\r\n");

            FirstHour = reader1.GetInt32(0);
            // When the window starts mid-hour, the first labelled column is the next whole hour
            // and a narrower spacer covers the remainder. Example: HourHeight 60 starting at 8:30
            // gives a spacer 60 - 60/60*30 = 30 wide, and the labels start at 9.
            if (reader1.GetInt32(1) > 0)
            {
                FirstHour = FirstHour + 1;

                colspan = colspan + 1;

                Response.Write("<td align=center>");
                Response.Write("<img src=\"img/booking/1x1transp.gif\" height=1 width=" + Convert.ToString(HourHeight - HourHeight / 60d * reader1.GetInt32(1)) + "><br>");
                Response.Write("</td>\r\n");
            }

            // Writes one labelled column per whole hour from FirstHour through hourTo inclusive.
            // colspan counts these cells plus the optional spacer and the trailing cell, so each
            // resource row can span the whole header. Example: 9:00 to 18:00 gives 10 hour cells
            // and colspan 11.
            for (i = FirstHour; i <= reader1.GetInt32(2); i++)
            {
                colspan = colspan + 1;
                Response.Write("<td align=center>");
                Response.Write("<img src=\"img/booking/1x1transp.gif\" height=1 width=" + Convert.ToString(HourHeight) + "><br>");
                Response.Write("<span class=booking_time>" + Convert.ToString(i) + ":00</class>");
                Response.Write("</td>\r\n");
            }

            colspan = colspan + 1;

            // A trailing half-hour-wide cell balances the half-width cell each resource row starts
            // with, because the labels are centred over their hour columns.
            Response.Write("    <td width=1><img src=img/booking/1x1transp.gif height=1 width=" + Convert.ToString(HourHeight / 2d) + ">\r\n" +
                           "    </td>\r\n" +
                           "</tr>");
        }
        reader1.Close();

        // Lists visible resources whose date range includes the chosen day, written as a
        // #d-Mon-yyyy# literal built from the three date parts.
        myQuery1 = "SELECT id, resourcename FROM tbl_resources WHERE groupid=" + Convert.ToString(ID) +
                   " AND isvisible=TRUE AND (#" + Convert.ToString(ReservationDay) + "-" + MonthNamesShot[ReservationMonth] + "-" + Convert.ToString(ReservationYear) + "# BETWEEN [resourcedatefrom] AND [resourcedateto])";

        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();

        if (reader1.HasRows)
        {
            while (reader1.Read())
            {
                Response.Write("<tr>\r\n");
                // The resource name links to the single-resource view, passing the resource id as
                // id.
                Response.Write("<td nowrap align=right ><a href=\"?act=viewresource&id=" + Convert.ToString(reader1.GetInt32(0)) + "\">" + reader1.GetString(1) + "</a></td>\r\n");
                Response.Write("<td colspan=" + Convert.ToString(colspan) + ">\r\n");
                // Each resource row nests a table. A half-hour spacer comes first so the hour
                // ticks line up under the centred labels, then the ruler and the bar, then a
                // closing spacer.
                Response.Write("<table border=0 cellspacing=0 cellpadding=0 >\r\n" +
                               "  <tr>\r\n" +
                               "    <td width=1><img src=\"img/booking/1x1transp.gif\" height=1 width=" + Convert.ToString(HourHeight / 2d) + "></td>\r\n" +
                               "    <td>\r\n");

                // The ruler mirrors the header. It draws a partial leading segment when the window
                // starts mid-hour, then one tick and line per hour, then a final tick.
                if (WorkMinuteFrom > 0)
                {
                    Response.Write("<img src=\"img/booking/violbuttk.gif\" height=1 width=" + Convert.ToString(HourHeight - HourHeight / 60d * WorkMinuteFrom) + ">");
                }

                for (i = FirstHour; i <= (WorkHourTo - 1); i++)
                {
                    // Each tick is 1 pixel wide and the line after it is HourHeight-1 wide, so the
                    // two together span exactly one hour.
                    Response.Write("<img src=\"img/booking/violbuttk.gif\" height=" + Convert.ToString(h / 3d) + " width=1>");
                    Response.Write("<img src=\"img/booking/violbuttk.gif\" height=1 width=" + Convert.ToString((HourHeight - 1)) + ">");
                }
                Response.Write("<img src=img/booking/violbuttk.gif height=" + Convert.ToString(h / 3d) + " width=1>");

                // A closing minute draws a partial segment after the last tick, sized with the
                // same formula as the leading one.
                if (WorkMinuteTo > 0)
                {
                    Response.Write("<img src=\"img/booking/violbuttk.gif\" height=1 width=" + Convert.ToString(HourHeight - HourHeight / 60d * WorkMinuteTo) + ">");
                }

                Response.Write("<br>\r\n");

                // The free cursor starts at the window opening and moves to each booking's end, so
                // the time between bookings becomes green segments.
                FreeHourFrom = WorkHourFrom;
                FreeMinuteFrom = WorkMinuteFrom;

                // Bookings of this resource on this day, in start order. The gap drawing depends
                // on that order, because each gap is measured from the previous booking's end.
                myQuery2 = "SELECT id, resourcebusyhourstart, resourcebusyminutestart, resourcebusyhourend, resourcebusyminuteend, resourcebusyname, resourcebusyperson FROM tbl_resourcesbusy " +
                           "WHERE resourceid=" + Convert.ToString(reader1.GetInt32(0)) + " AND (#" + Convert.ToString(ReservationDay) + "-" + MonthNamesShot[ReservationMonth] + "-" +
                           Convert.ToString(ReservationYear) + "# = [resourcebusydate]) AND isdeleted=FALSE " +
                           "ORDER BY resourcebusyhourstart, resourcebusyminutestart";

                // Runs on cn2 while reader1 holds cn1 open.
                cmd2 = new OleDbCommand(myQuery2, cn2);
                reader2 = cmd2.ExecuteReader();

                if (reader2.HasRows)
                {
                    while (reader2.Read())
                    {
                        // A gap is drawn only when the booking starts after the cursor, with a
                        // width of HourHeight times the gap in minutes over 60. Example: cursor at
                        // 9:00, booking at 10:15 and HourHeight 60 give (1*60+15)*60/60 = 75
                        // pixels, with the tooltip Free 9.0-10.15.
                        if ((reader2.GetInt32(1) * 60 + reader2.GetInt32(2)) > (FreeHourFrom * 60 + FreeMinuteFrom))
                        {
                            Response.Write("<img src=\"img/booking/greenbuttk.gif\" alt=\"Free " + Convert.ToString(FreeHourFrom) +
                                           "." + Convert.ToString(FreeMinuteFrom) + "-" + Convert.ToString(reader2.GetInt32(1)) +
                                           "." + Convert.ToString(reader2.GetInt32(2)) + "\" height=\"" + Convert.ToString(h) +
                                           "\" width=\"" + Convert.ToString((HourHeight * ((reader2.GetInt32(1) - FreeHourFrom) * 60 + reader2.GetInt32(2) - FreeMinuteFrom)) / 60d) + "\">");
                        }

                        // Minutes are zero-padded for the tooltip while hours are not, which gives
                        // text like 9.05-10.30.
                        if (reader2.GetInt32(2) < 10)
                        {
                            BookingMinute_str = "0" + Convert.ToString(reader2.GetInt32(2));
                        }
                        else
                        {
                            BookingMinute_str = Convert.ToString(reader2.GetInt32(2));
                        }
                        if (reader2.GetInt32(4) < 10)
                        {
                            BookingMinuteEnd_str = "0" + Convert.ToString(reader2.GetInt32(4));
                        }
                        else
                        {
                            BookingMinuteEnd_str = Convert.ToString(reader2.GetInt32(4));
                        }
                        // The tooltip starts with a fixed prefix and the time range. The booker's
                        // name and the case title are appended below when present.
                        BookingDescription = "Зарезервировал(а) " +
                                            Convert.ToString(reader2.GetInt32(1)) + "." + BookingMinute_str + "-" + Convert.ToString(reader2.GetInt32(3)) + "." + BookingMinuteEnd_str + " ";

                        // The person column holds a login that is looked up in the employee table
                        // through a positional parameter. When no employee matches, the tooltip
                        // keeps only the times. cn3 is used because reader1 and reader2 hold cn1
                        // and cn2.
                        myQuery3 = "SELECT lname, fname FROM tbl_employers WHERE winlogin=?";

                        cmd3 = new OleDbCommand(myQuery3, cn3);
                        cmd3.Parameters.AddWithValue("?", reader2.GetString(6));
                        reader3 = cmd3.ExecuteReader();

                        if (reader3.HasRows)
                        {
                            reader3.Read();
                            BookingDescription = BookingDescription + HtmlText(reader3.GetString(0)) + " " + HtmlText(reader3.GetString(1));
                        }

                        reader3.Close();

                        // Titles of one character or less are left out. The &nbsp; placeholder
                        // stored for an empty title is longer, so it passes this test and HtmlText
                        // writes it unencoded.
                        if (Strings.Len(reader2.GetString(5)) > 1)
                        {
                            BookingDescription = BookingDescription + " для " + HtmlText(reader2.GetString(5));
                        }

                        Response.Write("<a href=\"" + ScriptSelfName + "\">");
                        // Each booking is drawn as a 1-pixel black divider followed by a red bar
                        // as long as the booking minus one minute, rounded. Example: HourHeight 60
                        // and a booking from 10:00 to 11:30 give 60*(90-1)/60 = 89 pixels.
                        Response.Write("<img border=0 src=\"img/booking/blackbuttk.gif\" height=" + Convert.ToString(h) +
                                       " width=1 alt=\"" + BookingDescription + "\">");
                        Response.Write("<img border=0 src=\"img/booking/redbuttk.gif\" alt=\"" + BookingDescription +
                                       "\" height=\"" + Convert.ToString(h) + "\" width=\"" + Convert.ToString(decimal.Round(new decimal(HourHeight * ((reader2.GetInt32(3) - reader2.GetInt32(1)) * 60 + reader2.GetInt32(4) - reader2.GetInt32(2) - 1) / 60d), 0)) +
                                       "\"></a>");

                        // The cursor moves to this booking's end, which is where the next gap test
                        // and the closing segment start.
                        FreeHourFrom = reader2.GetInt32(3);
                        FreeMinuteFrom = reader2.GetInt32(4);
                    }

                    // After the last booking, any time left before the window closes is drawn as
                    // one green segment.
                    if ((FreeHourFrom * 60 + FreeMinuteFrom) < (WorkHourTo * 60 + WorkMinuteTo))
                    {
                        Response.Write("<img src=\"img/booking/greenbuttk.gif\" alt=\"Free " + Convert.ToString(FreeHourFrom) +
                                           "." + Convert.ToString(FreeMinuteFrom) + "-" + Convert.ToString(WorkHourTo) +
                                           "." + Convert.ToString(WorkMinuteTo) + "\" height=\"" + Convert.ToString(h) +
                                           "\" width=\"" + Convert.ToString((HourHeight * ((WorkHourTo - FreeHourFrom) * 60 + WorkMinuteTo - FreeMinuteFrom) / 60d)) + "\">");
                    }
                }
                else
                {
                    // With no bookings, the whole window is one green bar of HourHeight times the
                    // window in minutes over 60. Example: 9:00 to 18:00 at 67 pixels per hour
                    // gives 67*540/60 = 603 pixels.
                    Response.Write("<img src=\"img/booking/greenbuttk.gif\" alt=\"All interval free " + Convert.ToString(WorkHourFrom) +
                                     "." + Convert.ToString(WorkMinuteFrom) + "-" + Convert.ToString(WorkHourTo) +
                                     "." + Convert.ToString(WorkMinuteTo) + "\" height=\"" + Convert.ToString(h) +
                                     "\" width=\"" + Convert.ToString((HourHeight * ((WorkHourTo - WorkHourFrom) * 60 + WorkMinuteTo - WorkMinuteFrom) / 60d)) + "\">\r\n");
                }

                reader2.Close();

                Response.Write("    </td>\r\n");
                Response.Write("    <td width=1><img src=img/booking/1x1transp.gif height=1 width=" + Convert.ToString(HourHeight / 2d) + ">\r\n" +
                               "    </td>\r\n" +
                               "  </tr>\r\n" +
                               "</table>\r\n" +
                               "</td>\r\n" +
                               "</tr>\r\n");
            }

            Response.Write("</table>\r\n");
        }
        reader1.Close();

        // The navigation form carries empty date fields, which the arrow links fill on the client
        // before submitting.
        Response.Write("<form name=\"selectnextprevdatebooking\" action=\"" + ScriptSelfName + "\" method=\"post\">" +
                       "    <input type=hidden name=\"act\" value=\"viewresourcegroup\">" +
                       "    <input type=hidden name=\"id\" value=\"" + Convert.ToString(ID) + "\">" +
                       "    <input type=hidden name=\"resourcebusy_day_from\" value=\"\">" +
                       "    <input type=hidden name=\"resourcebusy_month_from\" value=\"\">" +
                       "    <input type=hidden name=\"resourcebusy_year_from\" value=\"\">");

        DateTime din1;
        DateTime din2;
        // The shown day is rebuilt as d-Mon-yyyy text and parsed with the current culture. The
        // days one back and one forward feed the arrows, and AddDays rolls months and years over.
        din1 = Convert.ToDateTime(Convert.ToString(ReservationDay) + "-" + MonthNamesShot[ReservationMonth] + "-" + Convert.ToString(ReservationYear));
        din2 = din1.AddDays(-1);
        din1 = din1.AddDays(1);

        Response.Write("<table border=0 cellspacing=0 width=100% align=center> <tr>");
        // The arrows write unpadded day and month numbers, which the handler parses back with
        // int.Parse.
        Response.Write("<tr><td align=left><a style=\"cursor: hand\" OnClick=\"document.selectnextprevdatebooking.resourcebusy_day_from.value='" + Convert.ToString(int.Parse(din2.ToString("dd"))) +
                       "';document.selectnextprevdatebooking.resourcebusy_month_from.value='" + Convert.ToString(int.Parse(din2.ToString("MM"))) +
                       "';document.selectnextprevdatebooking.resourcebusy_year_from.value='" + Convert.ToString(int.Parse(din2.ToString("yyyy"))) +
                       "';document.selectnextprevdatebooking.submit();\" Title=\"Prev Day\"><<<<</a></center></td>");
        Response.Write("<td align=center></td>");
        Response.Write("<td align=right><a style=\"cursor: hand\" OnClick=\"document.selectnextprevdatebooking.resourcebusy_day_from.value=" + Convert.ToString(int.Parse(din1.ToString("dd"))) +
                       ";document.selectnextprevdatebooking.resourcebusy_month_from.value=" + Convert.ToString(int.Parse(din1.ToString("MM"))) +
                       ";document.selectnextprevdatebooking.resourcebusy_year_from.value=" + Convert.ToString(int.Parse(din1.ToString("yyyy"))) +
                       ";document.selectnextprevdatebooking.submit();\" Title=\"Next Day\"> >>>></a></center></td>");
        Response.Write("</tr> </table>");

        Response.Write("</form>");

        // The booking form posts act=submitnewresourcereservation with the group id and
        // redirect=viewresourcegroup, so a successful booking returns to this chart.
        Response.Write("<form name=\"bookform\" action=\"" + ScriptSelfName + "\"  method=\"post\">" +
                       "    <input type=hidden name=\"act\" value=\"submitnewresourcereservation\">" +
                       "    <input type=hidden name=\"id\" value=\"" + Convert.ToString(ID) + "\">" +
                       "    <input type=hidden name=\"redirect\" value=\"viewresourcegroup\">");

        Response.Write("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width1=\"100%\">" +
                       "  <tr>" +
                       "    <td>&nbsp;&nbsp;&nbsp;Choose&nbsp;Resource<font color=red>*</font>&nbsp;&nbsp;&nbsp;</td>" +
                       "    <td>");

        // Not selected posts -1, which the submit method clamps to 0.
        Response.Write(" <select id=\"resource_id\" name=\"resource_id\">" +
                       "			<option value=\"-1\">Not selected</option>");

        // The choice list includes every resource of the group with a non-null id and name,
        // without the visibility and date filters the chart uses.
        myQuery1 = "SELECT id, resourcename FROM tbl_resources WHERE groupid=" + Convert.ToString(ID) +
                   " ORDER BY resourcename ASC";

        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();

        if (reader1.HasRows)
        {
            while (reader1.Read())
            {
                if (!reader1.IsDBNull(0) & !reader1.IsDBNull(1))
                {
                    Response.Write("<option value=\"" + Convert.ToString(reader1.GetInt32(0)) + "\">" + reader1.GetString(1) + "</option>");
                }
            }
        }
        reader1.Close();

        Response.Write("</select>");
        Response.Write("</td>");
        Response.Write("  </tr>");

        Response.Write("  <tr>" +
                       "    <td >&nbsp;&nbsp;&nbsp;Choose&nbsp;Date<font color=red>*</font>&nbsp;&nbsp;&nbsp;</td>" +
                       "    <td>");

        // The start date defaults to the day the chart shows.
        Response.Write("<select id=\"resourcebusy_day_from\" name=\"resourcebusy_day_from\">");
        for (i = 1; i <= 31; i++)
        {
            Response.Write("<option value=\"" + DayOfMonth[i] + "\"");
            if (i == ReservationDay)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + DayOfMonth[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"resourcebusy_month_from\" name=\"resourcebusy_month_from\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Convert.ToString(i) + "\"");
            if (i == ReservationMonth)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + MonthNames[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"resourcebusy_year_from\" name=\"resourcebusy_year_from\">");
        for (i = 1; i <= 11; i++)
        {
            Response.Write("<option value=\"" + Years[i] + "\"");
            if (Convert.ToDouble(Years[i]) == ReservationYear)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Years[i] + "</option>");
        }
        Response.Write("</select> ");

        // Checking Till reveals the end date and the weekday boxes on the client. An unchecked box
        // is not posted, which is how the submit method knows to ignore the end date.
        Response.Write("<input name=\"advanced_date\" type=\"checkbox\" value=\"false\" onclick=if(this.checked){advdate.style.display=\"\"}else{advdate.style.display=\"none\"}>Till:");
        Response.Write("<span id=advdate STYLE=\"display:none\">");
        Response.Write(" <select id=\"resourcebusy_day_to\" name=\"resourcebusy_day_to\">");
        for (i = 1; i <= 31; i++)
        {
            Response.Write("<option value=\"" + DayOfMonth[i] + "\"");
            if (i == BookingDay)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + DayOfMonth[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"resourcebusy_month_to\" name=\"resourcebusy_month_to\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Convert.ToString(i) + "\"");
            if (i == BookingMonth)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + MonthNames[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"resourcebusy_year_to\" name=\"resourcebusy_year_to\">");
        for (i = 1; i <= 11; i++)
        {
            Response.Write("<option value=\"" + Years[i] + "\"");
            if (Convert.ToDouble(Years[i]) == BookingYear)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Years[i] + "</option>");
        }
        Response.Write("	</select><br>");

        // Checkboxes without a value attribute post on when checked, and the submit method
        // compares against exactly that text.
        Response.Write("	<input type=checkbox id=\"resourcebusymonday\" name=\"resourcebusymonday\">Mo ");
        Response.Write("	<input type=checkbox id=\"resourcebusytuesday\" name=\"resourcebusytuesday\">Tu ");
        Response.Write("	<input type=checkbox id=\"resourcebusywednesday\" name=\"resourcebusywednesday\">We ");
        Response.Write("	<input type=checkbox id=\"resourcebusythursday\" name=\"resourcebusythursday\">Th ");
        Response.Write("	<input type=checkbox id=\"resourcebusyfriday\" name=\"resourcebusyfriday\">Fr ");
        Response.Write("	<input type=checkbox id=\"resourcebusysaturday\" name=\"resourcebusysaturday\">Sa ");
        Response.Write("	<input type=checkbox id=\"resourcebusysunday\" name=\"resourcebusysunday\">Su");
        Response.Write("</td></tr>");
        Response.Write("</span>");
        Response.Write("</td>");
        Response.Write("  </tr>");

        Response.Write("<tr>" +
                       "    <td >&nbsp;&nbsp;&nbsp;Time<font color=red>*</font>" +
                       "    </td> " +
                       "    <td>");

        // Hour choices run from the window's opening hour to its closing hour through the Hours
        // index offset. The start select preselects the opening hour and the end select preselects
        // the closing hour.
        Response.Write(" <select id=\"resourcebusy_hour_from\" name=\"resourcebusy_hour_from\">");
        for (i = (WorkHourFrom + 1); i <= (WorkHourTo + 1); i++)
        {
            Response.Write("<option value=\"" + Hours[i] + "\"");
            if (Convert.ToDouble(Hours[i]) == WorkHourFrom)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Hours[i] + "</option>");
        }
        Response.Write("			</select>");

        // Minute choices are fixed five-minute steps. The window's minute is preselected only when
        // it is a multiple of five.
        Response.Write("-<select id=\"resourcebusy_minute_from\" name=\"resourcebusy_minute_from\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Minutes[i] + "\"");
            if (Convert.ToDouble(Minutes[i]) == WorkMinuteFrom)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Minutes[i] + "</option>");
        }
        Response.Write("	</select>");

        Response.Write(" : <select id=\"resourcebusy_hour_to\" name=\"resourcebusy_hour_to\">");
        for (i = (WorkHourFrom + 1); i <= (WorkHourTo + 1); i++)
        {
            Response.Write("<option value=\"" + Hours[i] + "\"");
            if (Convert.ToDouble(Hours[i]) == WorkHourTo)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Hours[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write("-<select id=\"resourcebusy_minute_to\" name=\"resourcebusy_minute_to\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Minutes[i] + "\"");
            if (Convert.ToDouble(Minutes[i]) == WorkMinuteTo)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Minutes[i] + "</option>");
        }
        Response.Write("	</select></td></tr>");
        Response.Write("	<tr><td>&nbsp;&nbsp;&nbsp;Case Title&nbsp;&nbsp;&nbsp;</td>");
        // maxlength=250 limits the title and comment in the browser only, and the submit method
        // stores whatever text arrives.
        Response.Write("	<td><input value=\"\" type=\"text\" id=\"resourcebusyname\" name=\"resourcebusyname\" style=\"width: 400px\" maxlength=250></td></tr>");
        Response.Write("	<tr><td>&nbsp;&nbsp;&nbsp;Comments&nbsp;&nbsp;&nbsp;</td>");
        Response.Write("	<td><input value=\"\" type=\"text\" id=\"resourcebusydescription\" name=\"resourcebusydescription\" style=\"width: 400px\" maxlength=250></td></tr>");

        Response.Write("<tr><td></td><td><input type=\"submit\" value=\"Submit Reservation\"></td></tr>");
        Response.Write("</table>");
        Response.Write("</form>");
        Response.Write("</td></tr></table>");
        Response.Write("</body>");
        Response.Write("</html>");

        // Connections close in the reverse order of opening, after every reader on them has been
        // closed.
        cn3.Close();
        cn2.Close();
        cn1.Close();
    }

    /// <summary>
    /// Shows ten consecutive days for one resource starting at the chosen day, one chart row per
    /// day, using its group's working hours for scale and times. Day navigation and a booking form
    /// fixed to this resource follow.
    /// </summary>
    public void DisplayResource(int ID)
    {
        int HourHeight;
        int FirstHour = 0;
        int i;
        int j;

        int ReservationDay = 0;
        int ReservationMonth = 0;
        int ReservationYear = 0;

        int BookingDay = 0;
        int BookingMonth = 0;
        int BookingYear = 0;

        int WorkHourTo = 0;
        int WorkMinuteTo = 0;
        int WorkHourFrom = 0;
        int WorkMinuteFrom = 0;

        int GroupID = 0;

        int FreeHourFrom = 0;
        int FreeMinuteFrom = 0;

        ReservationDay = int.Parse(DateTime.Today.ToString("dd"));
        ReservationMonth = int.Parse(DateTime.Today.ToString("MM"));
        ReservationYear = int.Parse(DateTime.Today.ToString("yyyy"));

        BookingDay = int.Parse(DateTime.Today.ToString("dd"));
        BookingMonth = int.Parse(DateTime.Today.ToString("MM"));
        BookingYear = int.Parse(DateTime.Today.ToString("yyyy"));

        HourHeight = 0;

        int colspan;
        String BookingDescription;
        String BookingMinute_str;
        String BookingMinuteEnd_str;

        colspan = 0;
        BookingDescription = "";

        cn1 = new OleDbConnection(myConn1);
        cn1.Open();

        cn2 = new OleDbConnection(myConn2);
        cn2.Open();

        cn3 = new OleDbConnection(myConn3);
        cn3.Open();

        // Same date parsing and clamping as the group chart.
        if (Request["resourcebusy_day_from"] != null)
        {
            ReservationDay = int.Parse(Request["resourcebusy_day_from"]);
            if (ReservationDay < 0)
            {
                ReservationDay = 0;
            }

            BookingDay = ReservationDay;
        }

        if (Request["resourcebusy_month_from"] != null)
        {
            ReservationMonth = int.Parse(Request["resourcebusy_month_from"]);
            if (ReservationMonth < 0)
            {
                ReservationMonth = 0;
            }

            BookingMonth = ReservationMonth;
        }

        if (Request["resourcebusy_year_from"] != null)
        {
            ReservationYear = int.Parse(Request["resourcebusy_year_from"]);
            if (ReservationYear < 0)
            {
                ReservationYear = 0;
            }

            BookingYear = ReservationYear;
        }



        Response.Write("<html><head>");
        Response.Write("<meta http-equiv=\"Content-Type\" content=\"text/html; charset=windows-1251\">");
        Response.Write("<meta http-equiv=\"Pragma\" content=\"no-cache\">");
        Response.Write("<title>IOS - Booking</title>");
        Response.Write("</head>");

        Response.Write("<body marginLeft=0 marginTop=0 marginHeight=0 onload=\"top.document.getElementById('central_frame').style.height=document.body.scrollHeight+40;\">");
        Response.Write("<table align=center width=780 cellspacing=0 cellpadding=0>");
        Response.Write("<tr><td valign=top align=left>");

        // The date form posts back to viewresource with the same resource id.
        Response.Write("<form name=\"selectdatebooking\" action=\"" + ScriptSelfName + "\"  method=\"post\">" +
                       "    <input type=hidden name=\"act\" value=\"viewresource\">" +
                       "    <input type=hidden name=\"id\" value=\"" + Convert.ToString(ID) + "\">");

        Response.Write("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width1=\"100%\">" +
                       "  <tr>" +
                       "  <td>" +
                       "<select id=\"resourcebusy_day_from\" name=\"resourcebusy_day_from\">");
        for (i = 1; i <= 31; i++)
        {
            Response.Write("<option value=\"" + DayOfMonth[i] + "\"");
            if (i == ReservationDay)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + DayOfMonth[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"resourcebusy_month_from\" name=\"resourcebusy_month_from\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Convert.ToString(i) + "\"");
            if (i == ReservationMonth)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + MonthNames[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"resourcebusy_year_from\" name=\"resourcebusy_year_from\">");
        for (i = 1; i <= 11; i++)
        {
            Response.Write("<option value=\"" + Years[i] + "\"");
            if (Convert.ToDouble(Years[i]) == ReservationYear)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Years[i] + "</option>");
        }
        Response.Write("</select> ");

        Response.Write("<input type=\"submit\" value=\"Show Reservations\"></td></tr>" +
                       "</table>" +
                       "</form>");

        // Finds the resource's group. GroupID feeds the booking form's id field, because the
        // submit method checks times against the group.
        myQuery1 = "SELECT groupid FROM tbl_resources WHERE id=" + Convert.ToString(ID) + " AND isvisible=TRUE AND isdeleted=FALSE";

        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();

        if (reader1.HasRows)
        {
            reader1.Read();

            GroupID = reader1.GetInt32(0);

            // Uses reader1's value while reader1 is still open, which is why the working-hours
            // query runs on cn2.
            myQuery2 = "SELECT resourcegrouptimehourfrom, resourcegrouptimeminutefrom, resourcegrouptimehourto, resourcegrouptimeminuteto FROM tbl_resourcesgroups WHERE id=" +
                       Convert.ToString(reader1.GetInt32(0)) + " AND isvisible=TRUE AND isdeleted=FALSE ORDER BY resourcegrouptimehourfrom, resourcegrouptimeminutefrom ASC";

            cmd2 = new OleDbCommand(myQuery2, cn2);
            reader2 = cmd2.ExecuteReader();

            // If the resource or its group is missing, no header is written and HourHeight and
            // colspan stay 0, so the day rows are drawn with zero widths.
            if (reader2.HasRows)
            {
                reader2.Read();
                if (!reader2.IsDBNull(0))
                {
                    WorkHourFrom = reader2.GetInt32(0);
                }
                if (!reader2.IsDBNull(1))
                {
                    WorkMinuteFrom = reader2.GetInt32(1);
                }
                if (!reader2.IsDBNull(2))
                {
                    WorkHourTo = reader2.GetInt32(2);
                }
                if (!reader2.IsDBNull(3))
                {
                    WorkMinuteTo = reader2.GetInt32(3);
                }

                Response.Write("<table border=0 cellspacing=0 cellpadding=0>\r\n");

                // Same scale as the group chart, round(600 / (hourTo - hourFrom)) pixels per hour.
                HourHeight = int.Parse(Convert.ToString(decimal.Round(new decimal(600d / (reader2.GetInt32(2) - reader2.GetInt32(0))), 0)));
                Response.Write("<tr>\r\n");

                Response.Write("<td nowrap align=right><b>Resource\\Time</b></td>\r\n");

                // Partial first hour, hour columns and trailing cell follow the group chart.
                FirstHour = reader2.GetInt32(0);
                if (reader2.GetInt32(1) > 0)
                {
                    FirstHour = FirstHour + 1;

                    colspan = colspan + 1;

                    Response.Write("<td align=center>");
                    Response.Write("<img src=\"img/booking/1x1transp.gif\" height=1 width=" + Convert.ToString(HourHeight - HourHeight / 60d * reader2.GetInt32(1)) + "><br>");
                    Response.Write("</td>\r\n");
                }

                for (i = FirstHour; i <= reader2.GetInt32(2); i++)
                {
                    colspan = colspan + 1;
                    Response.Write("<td align=center>");
                    Response.Write("<img src=\"img/booking/1x1transp.gif\" height=1 width=" + Convert.ToString(HourHeight) + "><br>");
                    Response.Write("<span class=booking_time>" + Convert.ToString(i) + ":00</class>");
                    Response.Write("</td>\r\n");
                }

                colspan = colspan + 1;

                Response.Write("    <td width=1><img src=img/booking/1x1transp.gif height=1 width=" + Convert.ToString(HourHeight / 2d) + ">\r\n" +
                               "    </td>\r\n" +
                               "</tr>");
            }
            reader2.Close();
        }
        reader1.Close();

        DateTime din2;
        // din2 starts at the chosen day and moves forward one day per pass.
        din2 = Convert.ToDateTime(Convert.ToString(ReservationDay) + "-" + MonthNamesShot[ReservationMonth] + "-" + Convert.ToString(ReservationYear));

        // Ten passes, one per day. A day is skipped when the resource is hidden or outside its
        // validity range on that date, so fewer than ten rows may appear.
        for (j = 1; j <= 10; j++)
        {
            // Queries the single resource by id for each date, building a new date literal on
            // every pass.
            myQuery1 = "SELECT id, resourcename FROM tbl_resources WHERE id=" + Convert.ToString(ID) +
                       " AND isvisible=TRUE AND (#" + Convert.ToString(int.Parse(din2.ToString("dd"))) + "-" +
                       MonthNamesShot[int.Parse(din2.ToString("MM"))] + "-" +
                       Convert.ToString(int.Parse(din2.ToString("yyyy"))) + "# BETWEEN [resourcedatefrom] AND [resourcedateto])";

            cmd1 = new OleDbCommand(myQuery1, cn1);
            reader1 = cmd1.ExecuteReader();

            if (reader1.HasRows)
            {
                while (reader1.Read())
                {
                    Response.Write("<tr>\r\n");
                    // The row label is d.m.yyyy without padding, followed by the two-letter
                    // weekday indexed by DayOfWeek, where Sunday is 0.
                    Response.Write("<td nowrap align=right >" + Convert.ToString(int.Parse(din2.ToString("dd"))) + "." + Convert.ToString(int.Parse(din2.ToString("MM"))) + "." + Convert.ToString(int.Parse(din2.ToString("yyyy"))) +
                        " " + DayOfWeekNamesShot[Convert.ToInt32(din2.DayOfWeek)] + "</td>\r\n");
                    Response.Write("<td colspan=" + Convert.ToString(colspan) + ">\r\n");
                    Response.Write("<table border=0 cellspacing=0 cellpadding=0 >\r\n" +
                                   "  <tr>\r\n" +
                                   "    <td width=1><img src=\"img/booking/1x1transp.gif\" height=1 width=" + Convert.ToString(HourHeight / 2d) + "></td>\r\n" +
                                   "    <td>\r\n");

                    // The ruler, free cursor and bar below follow the group chart exactly. Only
                    // the date comes from din2 instead of the chosen day.
                    if (WorkMinuteFrom > 0)
                    {
                        Response.Write("<img src=\"img/booking/violbuttk.gif\" height=1 width=" + Convert.ToString(HourHeight - HourHeight / 60d * WorkMinuteFrom) + ">");
                    }

                    for (i = FirstHour; i <= (WorkHourTo - 1); i++)
                    {
                        Response.Write("<img src=\"img/booking/violbuttk.gif\" height=" + Convert.ToString(h / 3d) + " width=1>");
                        Response.Write("<img src=\"img/booking/violbuttk.gif\" height=1 width=" + Convert.ToString((HourHeight - 1)) + ">");
                    }
                    Response.Write("<img src=img/booking/violbuttk.gif height=" + Convert.ToString(h / 3d) + " width=1>");

                    if (WorkMinuteTo > 0)
                    {
                        Response.Write("<img src=\"img/booking/violbuttk.gif\" height=1 width=" + Convert.ToString(HourHeight - HourHeight / 60d * WorkMinuteTo) + ">");
                    }

                    Response.Write("<br>\r\n");

                    FreeHourFrom = WorkHourFrom;
                    FreeMinuteFrom = WorkMinuteFrom;

                    // Bookings of this resource on this row's date, in start order.
                    myQuery2 = "SELECT id, resourcebusyhourstart, resourcebusyminutestart, resourcebusyhourend, resourcebusyminuteend, resourcebusyname, resourcebusyperson FROM tbl_resourcesbusy " +
                               "WHERE resourceid=" + Convert.ToString(reader1.GetInt32(0)) + " AND (#" + Convert.ToString(int.Parse(din2.ToString("dd"))) + "-" +
                               MonthNamesShot[int.Parse(din2.ToString("MM"))] + "-" +
                               Convert.ToString(int.Parse(din2.ToString("yyyy"))) + "# = [resourcebusydate]) AND isdeleted=FALSE " +
                               "ORDER BY resourcebusyhourstart, resourcebusyminutestart";

                    cmd2 = new OleDbCommand(myQuery2, cn2);
                    reader2 = cmd2.ExecuteReader();

                    if (reader2.HasRows)
                    {
                        while (reader2.Read())
                        {
                            // A green gap is drawn only when this booking starts after the free
                            // cursor.
                            if ((reader2.GetInt32(1) * 60 + reader2.GetInt32(2)) > (FreeHourFrom * 60 + FreeMinuteFrom))
                            {
                                Response.Write("<img src=\"img/booking/greenbuttk.gif\" alt=\"Free " + Convert.ToString(FreeHourFrom) +
                                               "." + Convert.ToString(FreeMinuteFrom) + "-" + Convert.ToString(reader2.GetInt32(1)) +
                                               "." + Convert.ToString(reader2.GetInt32(2)) + "\" height=\"" + Convert.ToString(h) +
                                               "\" width=\"" + Convert.ToString((HourHeight * ((reader2.GetInt32(1) - FreeHourFrom) * 60 + reader2.GetInt32(2) - FreeMinuteFrom)) / 60d) + "\">");
                            }

                            if (reader2.GetInt32(2) < 10)
                            {
                                BookingMinute_str = "0" + Convert.ToString(reader2.GetInt32(2));
                            }
                            else
                            {
                                BookingMinute_str = Convert.ToString(reader2.GetInt32(2));
                            }
                            if (reader2.GetInt32(4) < 10)
                            {
                                BookingMinuteEnd_str = "0" + Convert.ToString(reader2.GetInt32(4));
                            }
                            else
                            {
                                BookingMinuteEnd_str = Convert.ToString(reader2.GetInt32(4));
                            }
                            BookingDescription = "Зарезервировал(а) " +
                                                Convert.ToString(reader2.GetInt32(1)) + "." + BookingMinute_str + "-" + Convert.ToString(reader2.GetInt32(3)) + "." + BookingMinuteEnd_str + " ";

                            myQuery3 = "SELECT lname, fname FROM tbl_employers WHERE winlogin=?";

                            cmd3 = new OleDbCommand(myQuery3, cn3);
                            // The employee lookup runs on cn3 while cn1 and cn2 hold the outer
                            // readers.
                            cmd3.Parameters.AddWithValue("?", reader2.GetString(6));
                            reader3 = cmd3.ExecuteReader();

                            if (reader3.HasRows)
                            {
                                reader3.Read();
                                BookingDescription = BookingDescription + HtmlText(reader3.GetString(0)) + " " + HtmlText(reader3.GetString(1));
                            }

                            reader3.Close();

                            if (Strings.Len(reader2.GetString(5)) > 1)
                            {
                                BookingDescription = BookingDescription + " для " + HtmlText(reader2.GetString(5));
                            }

                            Response.Write("<a href=\"" + ScriptSelfName + "\">");
                            Response.Write("<img border=0 src=\"img/booking/blackbuttk.gif\" height=" + Convert.ToString(h) +
                                           " width=1 alt=\"" + BookingDescription + "\">");
                            // A red bar of the booking's length minus one minute, scaled and
                            // rounded as in the group chart.
                            Response.Write("<img border=0 src=\"img/booking/redbuttk.gif\" alt=\"" + BookingDescription +
                                           "\" height=\"" + Convert.ToString(h) + "\" width=\"" + Convert.ToString(decimal.Round(new decimal(HourHeight * ((reader2.GetInt32(3) - reader2.GetInt32(1)) * 60 + reader2.GetInt32(4) - reader2.GetInt32(2) - 1) / 60d), 0)) +
                                           "\"></a>");

                            FreeHourFrom = reader2.GetInt32(3);
                            FreeMinuteFrom = reader2.GetInt32(4);
                        }

                        // Any time left after the last booking becomes a closing green segment.
                        if ((FreeHourFrom * 60 + FreeMinuteFrom) < (WorkHourTo * 60 + WorkMinuteTo))
                        {
                            Response.Write("<img src=\"img/booking/greenbuttk.gif\" alt=\"Free " + Convert.ToString(FreeHourFrom) +
                                               "." + Convert.ToString(FreeMinuteFrom) + "-" + Convert.ToString(WorkHourTo) +
                                               "." + Convert.ToString(WorkMinuteTo) + "\" height=\"" + Convert.ToString(h) +
                                               "\" width=\"" + Convert.ToString((HourHeight * ((WorkHourTo - FreeHourFrom) * 60 + WorkMinuteTo - FreeMinuteFrom) / 60d)) + "\">");
                        }
                    }
                    else
                    {
                        // A day without bookings is drawn as one green bar across the window.
                        Response.Write("<img src=\"img/booking/greenbuttk.gif\" alt=\"All interval free " + Convert.ToString(WorkHourFrom) +
                                         "." + Convert.ToString(WorkMinuteFrom) + "-" + Convert.ToString(WorkHourTo) +
                                         "." + Convert.ToString(WorkMinuteTo) + "\" height=\"" + Convert.ToString(h) +
                                         "\" width=\"" + Convert.ToString((HourHeight * ((WorkHourTo - WorkHourFrom) * 60 + WorkMinuteTo - WorkMinuteFrom) / 60d)) + "\">\r\n");
                    }

                    reader2.Close();

                    Response.Write("    </td>\r\n");
                    Response.Write("    <td width=1><img src=img/booking/1x1transp.gif height=1 width=" + Convert.ToString(HourHeight / 2d) + ">\r\n" +
                                   "    </td>\r\n" +
                                   "  </tr>\r\n" +
                                   "</table>\r\n" +
                                   "</td>\r\n" +
                                   "</tr>\r\n");
                }
            }
            reader1.Close();

            // The date moves forward only after the day's reader has closed, so the next pass can
            // reuse cn1.
            din2 = din2.AddDays(1);
        }

        Response.Write("</table>\r\n");

        Response.Write("<form name=\"selectnextprevdatebooking\" action=\"" + ScriptSelfName + "\" method=\"post\">" +
                       "    <input type=hidden name=\"act\" value=\"viewresource\">" +
                       "    <input type=hidden name=\"id\" value=\"" + Convert.ToString(ID) + "\">" +
                       "    <input type=hidden name=\"resourcebusy_day_from\" value=\"\">" +
                       "    <input type=hidden name=\"resourcebusy_month_from\" value=\"\">" +
                       "    <input type=hidden name=\"resourcebusy_year_from\" value=\"\">");

        DateTime din1;
        // Navigation still steps one day, not ten, from the chosen day.
        din1 = Convert.ToDateTime(Convert.ToString(ReservationDay) + "-" + MonthNamesShot[ReservationMonth] + "-" + Convert.ToString(ReservationYear));
        din2 = din1.AddDays(-1);
        din1 = din1.AddDays(1);

        Response.Write("<table border=0 cellspacing=0 width=100% align=center> <tr>");
        Response.Write("<tr><td align=left><a style=\"cursor: hand\" OnClick=\"document.selectnextprevdatebooking.resourcebusy_day_from.value='" + Convert.ToString(int.Parse(din2.ToString("dd"))) +
                       "';document.selectnextprevdatebooking.resourcebusy_month_from.value='" + Convert.ToString(int.Parse(din2.ToString("MM"))) +
                       "';document.selectnextprevdatebooking.resourcebusy_year_from.value='" + Convert.ToString(int.Parse(din2.ToString("yyyy"))) +
                       "';document.selectnextprevdatebooking.submit();\" Title=\"Prev Day\"><<<<</a></center></td>");
        Response.Write("<td align=center></td>");
        Response.Write("<td align=right><a style=\"cursor: hand\" OnClick=\"document.selectnextprevdatebooking.resourcebusy_day_from.value=" + Convert.ToString(int.Parse(din1.ToString("dd"))) +
                       ";document.selectnextprevdatebooking.resourcebusy_month_from.value=" + Convert.ToString(int.Parse(din1.ToString("MM"))) +
                       ";document.selectnextprevdatebooking.resourcebusy_year_from.value=" + Convert.ToString(int.Parse(din1.ToString("yyyy"))) +
                       ";document.selectnextprevdatebooking.submit();\" Title=\"Next Day\"> >>>></a></center></td>");
        Response.Write("</tr> </table>");

        Response.Write("</form>");

        // The form posts the group id as id and this resource as a hidden resource_id, with
        // redirect=viewresource. The submit method can then check the group hours and return here
        // by resource id.
        Response.Write("<form name=\"bookform\" action=\"" + ScriptSelfName + "\"  method=\"post\">" +
                       "    <input type=hidden name=\"act\" value=\"submitnewresourcereservation\">" +
                       "    <input type=hidden name=\"id\" value=\"" + Convert.ToString(GroupID) + "\">" +
                       "    <input type=hidden name=\"resource_id\" value=\"" + Convert.ToString(ID) + "\">" +
                       "    <input type=hidden name=\"redirect\" value=\"viewresource\">");

        Response.Write("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width1=\"100%\">");

        Response.Write("  <tr>" +
                       "    <td >&nbsp;&nbsp;&nbsp;Choose&nbsp;Date<font color=red>*</font>&nbsp;&nbsp;&nbsp;</td>" +
                       "    <td>");

        Response.Write("<select id=\"resourcebusy_day_from\" name=\"resourcebusy_day_from\">");
        for (i = 1; i <= 31; i++)
        {
            Response.Write("<option value=\"" + DayOfMonth[i] + "\"");
            if (i == ReservationDay)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + DayOfMonth[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"resourcebusy_month_from\" name=\"resourcebusy_month_from\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Convert.ToString(i) + "\"");
            if (i == ReservationMonth)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + MonthNames[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"resourcebusy_year_from\" name=\"resourcebusy_year_from\">");
        for (i = 1; i <= 11; i++)
        {
            Response.Write("<option value=\"" + Years[i] + "\"");
            if (Convert.ToDouble(Years[i]) == ReservationYear)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Years[i] + "</option>");
        }
        Response.Write("</select> ");

        // The Till controls work as in the group form.
        Response.Write("<input name=\"advanced_date\" type=\"checkbox\" value=\"false\" onclick=if(this.checked){advdate.style.display=\"\"}else{advdate.style.display=\"none\"}>Till:");
        Response.Write("<span id=advdate STYLE=\"display:none\">");
        Response.Write(" <select id=\"resourcebusy_day_to\" name=\"resourcebusy_day_to\">");
        for (i = 1; i <= 31; i++)
        {
            Response.Write("<option value=\"" + DayOfMonth[i] + "\"");
            if (i == BookingDay)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + DayOfMonth[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"resourcebusy_month_to\" name=\"resourcebusy_month_to\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Convert.ToString(i) + "\"");
            if (i == BookingMonth)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + MonthNames[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"resourcebusy_year_to\" name=\"resourcebusy_year_to\">");
        for (i = 1; i <= 11; i++)
        {
            Response.Write("<option value=\"" + Years[i] + "\"");
            if (Convert.ToDouble(Years[i]) == BookingYear)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Years[i] + "</option>");
        }
        Response.Write("	</select><br>");

        Response.Write("	<input type=checkbox id=\"resourcebusymonday\" name=\"resourcebusymonday\">Mo ");
        Response.Write("	<input type=checkbox id=\"resourcebusytuesday\" name=\"resourcebusytuesday\">Tu ");
        Response.Write("	<input type=checkbox id=\"resourcebusywednesday\" name=\"resourcebusywednesday\">We ");
        Response.Write("	<input type=checkbox id=\"resourcebusythursday\" name=\"resourcebusythursday\">Th ");
        Response.Write("	<input type=checkbox id=\"resourcebusyfriday\" name=\"resourcebusyfriday\">Fr ");
        Response.Write("	<input type=checkbox id=\"resourcebusysaturday\" name=\"resourcebusysaturday\">Sa ");
        Response.Write("	<input type=checkbox id=\"resourcebusysunday\" name=\"resourcebusysunday\">Su");
        Response.Write("</td></tr>");
        Response.Write("</span>");
        Response.Write("</td>");
        Response.Write("  </tr>");

        Response.Write("<tr>" +
                       "    <td >&nbsp;&nbsp;&nbsp;Time<font color=red>*</font>" +
                       "    </td> " +
                       "    <td>");

        Response.Write(" <select id=\"resourcebusy_hour_from\" name=\"resourcebusy_hour_from\">");
        // Hour and minute choices come from the group's working window, as in the group form.
        for (i = (WorkHourFrom + 1); i <= (WorkHourTo + 1); i++)
        {
            Response.Write("<option value=\"" + Hours[i] + "\"");
            if (Convert.ToDouble(Hours[i]) == WorkHourFrom)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Hours[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write("-<select id=\"resourcebusy_minute_from\" name=\"resourcebusy_minute_from\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Minutes[i] + "\"");
            if (Convert.ToDouble(Minutes[i]) == WorkMinuteFrom)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Minutes[i] + "</option>");
        }
        Response.Write("	</select>");

        Response.Write(" : <select id=\"resourcebusy_hour_to\" name=\"resourcebusy_hour_to\">");
        for (i = (WorkHourFrom + 1); i <= (WorkHourTo + 1); i++)
        {
            Response.Write("<option value=\"" + Hours[i] + "\"");
            if (Convert.ToDouble(Hours[i]) == WorkHourTo)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Hours[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write("-<select id=\"resourcebusy_minute_to\" name=\"resourcebusy_minute_to\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Minutes[i] + "\"");
            if (Convert.ToDouble(Minutes[i]) == WorkMinuteTo)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Minutes[i] + "</option>");
        }
        Response.Write("	</select></td></tr>");
        Response.Write("	<tr><td>&nbsp;&nbsp;&nbsp;Case Title&nbsp;&nbsp;&nbsp;</td>");
        Response.Write("	<td><input value=\"\" type=\"text\" id=\"resourcebusyname\" name=\"resourcebusyname\" style=\"width: 400px\" maxlength=250></td></tr>");
        Response.Write("	<tr><td>&nbsp;&nbsp;&nbsp;Comments&nbsp;&nbsp;&nbsp;</td>");
        Response.Write("	<td><input value=\"\" type=\"text\" id=\"resourcebusydescription\" name=\"resourcebusydescription\" style=\"width: 400px\" maxlength=250></td></tr>");

        Response.Write("<tr><td></td><td><input type=\"submit\" value=\"Submit Reservation\"></td></tr>");
        Response.Write("</table>");
        Response.Write("</form>");
        Response.Write("</td></tr></table>");
        Response.Write("</body>");
        Response.Write("</html>");

        cn3.Close();
        cn2.Close();
        cn1.Close();
    }

    /// <summary>
    /// Books one resource for a time window, either on one day or on the checked weekdays across a
    /// date range. ID is the group id and resource_id is the resource. Each day passes three checks
    /// in order: the window lies inside the group hours, the resource is in the group and valid
    /// across the whole range, and no existing booking overlaps. Free days are inserted, busy days
    /// print Resource Busy, and the final Busy value decides the redirect.
    /// </summary>
    public void SubmitNewReservationResourceBtn(int ID, String Redirect)
    {
        // Busy starts true, so when the group or resource check finds no row, nothing is inserted
        // and no redirect happens.
        bool Busy = true;
        int dayfrom;
        int dayto;
        int monthfrom;
        int monthto;
        int yearfrom;
        int yearto;
        String BookingDescription;
        bool BookingMonday = false;
        bool BookingTuesday = false;
        bool BookingWednesday = false;
        bool BookingThursday = false;
        bool BookingFriday = false;
        bool BookingSaturday = false;
        bool BookingSunday = false;
        String BookingFromDate;
        String BookingToDate;
        String BookingPerson;
        int BookingHourStart;
        int BookingMinuteStart;
        int BookingHourEnd;
        int BookingMinuteEnd;
        int resource_id;
        String BookingName;

        // Every numeric field follows the same pattern: an absent value becomes 0, a negative
        // value is clamped to 0, and non-numeric text makes int.Parse throw.
        if (Request["resource_id"] != null)
        {
            resource_id = int.Parse(Request["resource_id"]);
            if (resource_id < 0)
            {
                resource_id = 0;
            }
        }
        else
        {
            resource_id = 0;
        }

        if (Request["resourcebusy_hour_from"] != null)
        {
            BookingHourStart = int.Parse(Request["resourcebusy_hour_from"]);
            if (BookingHourStart < 0)
            {
                BookingHourStart = 0;
            }
        }
        else
        {
            BookingHourStart = 0;
        }

        if (Request["resourcebusy_minute_from"] != null)
        {
            BookingMinuteStart = int.Parse(Request["resourcebusy_minute_from"]);
            if (BookingMinuteStart < 0)
            {
                BookingMinuteStart = 0;
            }
        }
        else
        {
            BookingMinuteStart = 0;
        }

        if (Request["resourcebusy_hour_to"] != null)
        {
            BookingHourEnd = int.Parse(Request["resourcebusy_hour_to"]);
            if (BookingHourEnd < 0)
            {
                BookingHourEnd = 0;
            }
        }
        else
        {
            BookingHourEnd = 0;
        }

        if (Request["resourcebusy_minute_to"] != null)
        {
            BookingMinuteEnd = int.Parse(Request["resourcebusy_minute_to"]);
            if (BookingMinuteEnd < 0)
            {
                BookingMinuteEnd = 0;
            }
        }
        else
        {
            BookingMinuteEnd = 0;
        }

        // Day, month and year are not range-checked. A month outside 1 to 12 either indexes past
        // MonthNamesShot or yields date text that does not parse.
        if (Request["resourcebusy_day_from"] != null)
        {
            dayfrom = int.Parse(Request["resourcebusy_day_from"]);
            if (dayfrom < 0)
            {
                dayfrom = 0;
            }
        }
        else
        {
            dayfrom = 0;
        }

        if (Request["resourcebusy_month_from"] != null)
        {
            monthfrom = int.Parse(Request["resourcebusy_month_from"]);
            if (monthfrom < 0)
            {
                monthfrom = 0;
            }
        }
        else
        {
            monthfrom = 0;
        }

        if (Request["resourcebusy_year_from"] != null)
        {
            yearfrom = int.Parse(Request["resourcebusy_year_from"]);
            if (yearfrom < 0)
            {
                yearfrom = 0;
            }
        }
        else
        {
            yearfrom = 0;
        }

        if (Request["resourcebusy_day_to"] != null)
        {
            dayto = int.Parse(Request["resourcebusy_day_to"]);
            if (dayto < 0)
            {
                dayto = 0;
            }
        }
        else
        {
            dayto = 0;
        }

        if (Request["resourcebusy_month_to"] != null)
        {
            monthto = int.Parse(Request["resourcebusy_month_to"]);
            if (monthto < 0)
            {
                monthto = 0;
            }
        }
        else
        {
            monthto = 0;
        }

        if (Request["resourcebusy_year_to"] != null)
        {
            yearto = int.Parse(Request["resourcebusy_year_to"]);
            if (yearto < 0)
            {
                yearto = 0;
            }
        }
        else
        {
            yearto = 0;
        }

        // Without "Till" the hidden end date is not the user's: the booking is for the start day.
        if (Request["advanced_date"] == null)
        {
            dayto = dayfrom;
            monthto = monthfrom;
            yearto = yearfrom;
        }

        // The #...# strings are date literals spliced into the SQL. BookingToDate stays the range
        // end throughout, while BookingFromDate is rewritten for each day in the multi-day loop.
        BookingFromDate = "#" + Convert.ToString(dayfrom) + "-" + MonthNamesShot[monthfrom] + "-" + Convert.ToString(yearfrom) + "#";
        BookingToDate = "#" + Convert.ToString(dayto) + "-" + MonthNamesShot[monthto] + "-" + Convert.ToString(yearto) + "#";

        // A weekday box counts only when it is posted with exactly on. The else branches restate
        // the default of false.
        if (Request["resourcebusymonday"] != null)
        {
            if (String.Compare(Request["resourcebusymonday"], "on") == 0)
            {
                BookingMonday = true;
            }
        }
        else
        {
            BookingMonday = false;
        }

        if (Request["resourcebusytuesday"] != null)
        {
            if (String.Compare(Request["resourcebusytuesday"], "on") == 0)
            {
                BookingTuesday = true;
            }
        }
        else
        {
            BookingTuesday = false;
        }

        if (Request["resourcebusywednesday"] != null)
        {
            if (String.Compare(Request["resourcebusywednesday"], "on") == 0)
            {
                BookingWednesday = true;
            }
        }
        else
        {
            BookingWednesday = false;
        }

        if (Request["resourcebusythursday"] != null)
        {
            if (String.Compare(Request["resourcebusythursday"], "on") == 0)
            {
                BookingThursday = true;
            }
        }
        else
        {
            BookingThursday = false;
        }

        if (Request["resourcebusyfriday"] != null)
        {
            if (String.Compare(Request["resourcebusyfriday"], "on") == 0)
            {
                BookingFriday = true;
            }
        }
        else
        {
            BookingFriday = false;
        }

        if (Request["resourcebusysaturday"] != null)
        {
            if (String.Compare(Request["resourcebusysaturday"], "on") == 0)
            {
                BookingSaturday = true;
            }
        }
        else
        {
            BookingSaturday = false;
        }

        if (Request["resourcebusysunday"] != null)
        {
            if (String.Compare(Request["resourcebusysunday"], "on") == 0)
            {
                BookingSunday = true;
            }
        }
        else
        {
            BookingSunday = false;
        }

        DateTime FromDate;
        DateTime ToDate;

        // DateTime.Parse reads the same d-Mon-yyyy text with the current culture. A day past the
        // end of its month throws here instead of rolling over.
        FromDate = DateTime.Parse(Convert.ToString(dayfrom) + "-" + MonthNamesShot[monthfrom] + "-" + Convert.ToString(yearfrom));
        ToDate = DateTime.Parse(Convert.ToString(dayto) + "-" + MonthNamesShot[monthto] + "-" + Convert.ToString(yearto));
        // DateDiff in days gives ToDate minus FromDate, and the week arguments do not affect a day
        // interval. The result is 0 for one day and positive for a range. If the end is before the
        // start it is negative, neither branch below runs, Busy stays true and the response stays
        // empty.
        int lengthdiff = int.Parse(Convert.ToString(Microsoft.VisualBasic.DateAndTime.DateDiff("d", FromDate, ToDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday,
            Microsoft.VisualBasic.FirstWeekOfYear.Jan1)));

        // A missing or empty title, comment or person is stored as the &nbsp; placeholder, which
        // HtmlText later writes unencoded.
        BookingDescription = "&nbsp;";
        BookingName = "&nbsp;";
        BookingPerson = "&nbsp;";

        if (Request["resourcebusyname"] != null)
        {
            BookingName = Request["resourcebusyname"];
            if (Strings.Len(BookingName) == 0)
            {
                BookingName = "&nbsp;";
            }
        }

        if (Request["resourcebusydescription"] != null)
        {
            BookingDescription = Request["resourcebusydescription"];
            if (Strings.Len(BookingDescription) == 0)
            {
                BookingDescription = "&nbsp;";
            }
        }

        // The booker is the authenticated user's name. Anonymous requests keep the placeholder.
        if (Strings.Len(HttpContext.Current.User.Identity.Name) > 0)
        {
            BookingPerson = HttpContext.Current.User.Identity.Name;
        }

        // Each check level has its own connection so that the readers can nest, and cn4 carries
        // the insert.
        cn1 = new OleDbConnection(myConn1);
        cn1.Open();

        cn2 = new OleDbConnection(myConn2);
        cn2.Open();

        cn3 = new OleDbConnection(myConn3);
        cn3.Open();

        cn4 = new OleDbConnection(myConn4);
        cn4.Open();

        // A zero difference books one day and ignores the weekday boxes.
        if (lengthdiff == 0)
        {
            // Checks the window against the group hours in minutes since midnight: the start must
            // be at or after opening and the end at or before closing. Example: a group open 9:00
            // to 18:00 spans 540 to 1080, so a request from 17:00 to 18:30 ends at 1110 and
            // returns no row.
            myQuery1 = "SELECT id FROM tbl_resourcesgroups WHERE id=" + Convert.ToString(ID) +
                       " AND (resourcegrouptimehourfrom*60+resourcegrouptimeminutefrom)<=" +
                       Convert.ToString((BookingHourStart * 60 + BookingMinuteStart)) + " AND (resourcegrouptimehourto*60+resourcegrouptimeminuteto)>=" +
                       Convert.ToString((BookingHourEnd * 60 + BookingMinuteEnd)) + " AND isdeleted=FALSE";

            cmd1 = new OleDbCommand(myQuery1, cn1);
            reader1 = cmd1.ExecuteReader();

            if (reader1.HasRows)
            {
                reader1.Read();

                // Confirms the resource belongs to that group and that its validity dates span the
                // whole requested range.
                myQuery2 = "SELECT id FROM tbl_resources WHERE id=" + Convert.ToString(resource_id) +
                           " AND groupid=" + Convert.ToString(reader1.GetInt32(0)) +
                           " AND resourcedatefrom<=" + BookingFromDate + " AND resourcedateto>=" + BookingToDate +
                           " AND isdeleted=FALSE";

                cmd2 = new OleDbCommand(myQuery2, cn2);
                reader2 = cmd2.ExecuteReader();

                if (reader2.HasRows)
                {
                    reader2.Read();

                    // Finds bookings on the same date that overlap the new window in minutes. A
                    // match is the new window lying inside an existing one, starting before and
                    // ending after an existing start, or starting before and ending after an
                    // existing end. Example: existing 10:00-11:00 (600-660) and new 10:30-11:30
                    // (630-690) match the third test. New 11:00-12:00 matches none, so
                    // back-to-back bookings are allowed.
                    myQuery3 = "SELECT id FROM tbl_resourcesbusy WHERE resourceid=" + Convert.ToString(resource_id) + " AND (resourcebusydate=" + BookingFromDate +
                               ") AND ((" + Convert.ToString(BookingHourStart * 60 + BookingMinuteStart) + ">=(resourcebusyhourstart*60+resourcebusyminutestart) AND " +
                               Convert.ToString(BookingHourEnd * 60 + BookingMinuteEnd) + "<=(resourcebusyhourend*60+resourcebusyminuteend)) OR (" +
                               Convert.ToString(BookingHourStart * 60 + BookingMinuteStart) + "<(resourcebusyhourstart*60+resourcebusyminutestart) AND " +
                               Convert.ToString(BookingHourEnd * 60 + BookingMinuteEnd) + ">(resourcebusyhourstart*60+resourcebusyminutestart)) OR (" +
                               Convert.ToString(BookingHourStart * 60 + BookingMinuteStart) + "<(resourcebusyhourend*60+resourcebusyminuteend) AND " +
                               Convert.ToString(BookingHourEnd * 60 + BookingMinuteEnd) + ">(resourcebusyhourend*60+resourcebusyminuteend))) AND isdeleted=FALSE";

                    cmd3 = new OleDbCommand(myQuery3, cn3);
                    reader3 = cmd3.ExecuteReader();

                    // Any returned row marks the slot busy, and no row clears Busy.
                    if (reader3.HasRows)
                    {
                        while (reader3.Read())
                        {
                            Busy = true;
                        }
                    }
                    else
                    {
                        Busy = false;
                    }

                    reader3.Close();
                }
                reader2.Close();
            }
            reader1.Close();

            if (!Busy)
            {
                // Only integers and the date literal are spliced in as text. Title, comment and
                // person go through positional ? parameters, so the three AddWithValue calls must
                // stay in the order of the columns.
                myQuery4 = "INSERT INTO tbl_resourcesbusy (resourceid, resourcebusydate, resourcebusyhourstart, resourcebusyminutestart, resourcebusyhourend, resourcebusyminuteend, resourcebusyname, resourcebusydescription, resourcebusyperson) VALUES (" +
                       Convert.ToString(resource_id) + ", " + BookingFromDate + ", " +
                       Convert.ToString(BookingHourStart) + ", " + Convert.ToString(BookingMinuteStart) + ", " +
                       Convert.ToString(BookingHourEnd) + ", " + Convert.ToString(BookingMinuteEnd) + ", ?, ?, ?)";

                cmd4 = new OleDbCommand(myQuery4, cn4);
                cmd4.Parameters.AddWithValue("?", BookingName);
                cmd4.Parameters.AddWithValue("?", BookingDescription);
                cmd4.Parameters.AddWithValue("?", BookingPerson);
                cmd4.ExecuteNonQuery();
            }
            else
            {
                // The busy message is written into an otherwise empty response, and no redirect
                // follows.
                Response.Write("Resource Busy");
            }
        }
        else if (lengthdiff > 0)
        {
            // Walks every date from start to end inclusive, and FromDate advances at the bottom of
            // each pass whether or not that date was booked. Example: a start on a Monday, an end
            // on the following Sunday and the Mo and We boxes give a difference of 6, seven passes
            // and two bookings.
            for (i = 0; i <= lengthdiff; i++)
            {
                // The non-short-circuit | and & still give the plain logical result: true when the
                // current weekday matches a checked box. With no box checked, no date is tried and
                // Busy stays true.
                if (((FromDate.DayOfWeek == DayOfWeek.Sunday) & (BookingSunday == true)) |
                    ((FromDate.DayOfWeek == DayOfWeek.Monday) & (BookingMonday == true)) |
                    ((FromDate.DayOfWeek == DayOfWeek.Tuesday) & (BookingTuesday == true)) |
                    ((FromDate.DayOfWeek == DayOfWeek.Wednesday) & (BookingWednesday == true)) |
                    ((FromDate.DayOfWeek == DayOfWeek.Thursday) & (BookingThursday == true)) |
                    ((FromDate.DayOfWeek == DayOfWeek.Friday) & (BookingFriday == true)) |
                    ((FromDate.DayOfWeek == DayOfWeek.Saturday) & (BookingSaturday == true)))
                {
                    // The per-day literal uses the zero-padded day and MonthNamesShot, so only the
                    // date part changes between passes.
                    BookingFromDate = "#" + FromDate.ToString("dd") + "-" + MonthNamesShot[Convert.ToInt32(FromDate.ToString("MM"))] + "-" + FromDate.ToString("yyyy") + "#";

                    // The group window check repeats on every tried date, with the same result
                    // each time.
                    myQuery1 = "SELECT id FROM tbl_resourcesgroups WHERE id=" + Convert.ToString(ID) +
                       " AND (resourcegrouptimehourfrom*60+resourcegrouptimeminutefrom)<=" +
                       Convert.ToString((BookingHourStart * 60 + BookingMinuteStart)) + " AND (resourcegrouptimehourto*60+resourcegrouptimeminuteto)>=" +
                       Convert.ToString((BookingHourEnd * 60 + BookingMinuteEnd)) + " AND isdeleted=FALSE";

                    cmd1 = new OleDbCommand(myQuery1, cn1);
                    reader1 = cmd1.ExecuteReader();

                    if (reader1.HasRows)
                    {
                        reader1.Read();

                        // BookingToDate is still the range end, so the resource must be valid
                        // through the whole range on every pass.
                        myQuery2 = "SELECT id FROM tbl_resources WHERE id=" + Convert.ToString(resource_id) +
                                   " AND groupid=" + Convert.ToString(reader1.GetInt32(0)) +
                                   " AND resourcedatefrom<=" + BookingFromDate + " AND resourcedateto>=" + BookingToDate +
                                   " AND isdeleted=FALSE";

                        cmd2 = new OleDbCommand(myQuery2, cn2);
                        reader2 = cmd2.ExecuteReader();

                        if (reader2.HasRows)
                        {
                            reader2.Read();

                            myQuery3 = "SELECT id FROM tbl_resourcesbusy WHERE resourceid=" + Convert.ToString(resource_id) + " AND (resourcebusydate=" + BookingFromDate +
                                       ") AND ((" + Convert.ToString(BookingHourStart * 60 + BookingMinuteStart) + ">=(resourcebusyhourstart*60+resourcebusyminutestart) AND " +
                                       Convert.ToString(BookingHourEnd * 60 + BookingMinuteEnd) + "<=(resourcebusyhourend*60+resourcebusyminuteend)) OR (" +
                                       Convert.ToString(BookingHourStart * 60 + BookingMinuteStart) + "<(resourcebusyhourstart*60+resourcebusyminutestart) AND " +
                                       Convert.ToString(BookingHourEnd * 60 + BookingMinuteEnd) + ">(resourcebusyhourstart*60+resourcebusyminutestart)) OR (" +
                                       Convert.ToString(BookingHourStart * 60 + BookingMinuteStart) + "<(resourcebusyhourend*60+resourcebusyminuteend) AND " +
                                       Convert.ToString(BookingHourEnd * 60 + BookingMinuteEnd) + ">(resourcebusyhourend*60+resourcebusyminuteend))) AND isdeleted=FALSE";

                            // The overlap test uses the current date only, so each weekday is
                            // checked against its own bookings.
                            cmd3 = new OleDbCommand(myQuery3, cn3);
                            reader3 = cmd3.ExecuteReader();

                            if (reader3.HasRows)
                            {
                                while (reader3.Read())
                                {
                                    Busy = true;
                                }
                            }
                            else
                            {
                                Busy = false;
                            }

                            reader3.Close();
                        }
                        reader2.Close();
                    }
                    reader1.Close();

                    // Each free date is inserted on its own. A busy date prints Resource Busy and
                    // the loop continues, so a range can end up partly booked.
                    if (!Busy)
                    {
                        myQuery4 = "INSERT INTO tbl_resourcesbusy (resourceid, resourcebusydate, resourcebusyhourstart, resourcebusyminutestart, resourcebusyhourend, resourcebusyminuteend, resourcebusyname, resourcebusydescription, resourcebusyperson) VALUES (" +
                               Convert.ToString(resource_id) + ", " + BookingFromDate + ", " +
                               Convert.ToString(BookingHourStart) + ", " + Convert.ToString(BookingMinuteStart) + ", " +
                               Convert.ToString(BookingHourEnd) + ", " + Convert.ToString(BookingMinuteEnd) + ", ?, ?, ?)";

                        cmd4 = new OleDbCommand(myQuery4, cn4);
                        cmd4.Parameters.AddWithValue("?", BookingName);
                        cmd4.Parameters.AddWithValue("?", BookingDescription);
                        cmd4.Parameters.AddWithValue("?", BookingPerson);
                        cmd4.ExecuteNonQuery();
                    }
                    else
                    {
                        Response.Write("Resource Busy");
                    }
                }

                // Advances unconditionally, so dates on unchecked weekdays are passed over.
                FromDate = FromDate.AddDays(1);
            }
        }

        // All connections close before the redirect.
        cn4.Close();
        cn3.Close();
        cn2.Close();
        cn1.Close();

        // Busy reflects only the last date checked. With a range, a free last date redirects even
        // if earlier dates were busy, and a busy last date leaves the messages on screen.
        // Response.Redirect ends the response.
        if (!Busy)
        {
            if (String.Compare(Redirect, "viewresourcegroup") == 0)
            {
                // viewresourcegroup returns with ID as the group, viewresource returns with
                // resource_id, and any other value goes to the menu.
                Response.Redirect(ScriptSelfName + "?act=viewresourcegroup&id=" + Convert.ToString(ID));
            }
            else if (String.Compare(Redirect, "viewresource") == 0)
            {
                Response.Redirect(ScriptSelfName + "?act=viewresource&id=" + Convert.ToString(resource_id));
            }
            else
            {
                Response.Redirect(ScriptSelfName);
            }
        }
    }

    /// <summary>
    /// Lists, for one day, every event of a group that is scheduled on that weekday and within its
    /// date range. Each time interval gets a row per booked person and a row per free place. Free
    /// rows link to bookevent with the event, the interval and the date in the query string.
    /// </summary>
    public void DisplayEventsGroup(int ID)
    {
        int day;
        int month;
        int year;
        DateTime FromDate;
        int breakscount = 0;
        String BookingHour_str;
        String BookingMinute_str;
        String BookingHourEnd_str;
        String BookingMinuteEnd_str;

        BookingHour_str = "";
        BookingMinute_str = "";
        BookingHourEnd_str = "";
        BookingMinuteEnd_str = "";

        day = 0;
        month = 0;
        year = 0;

        // Today is the default date, and posted eventbusy_* fields override it.
        day = int.Parse(DateTime.Today.ToString("dd"));
        month = int.Parse(DateTime.Today.ToString("MM"));
        year = int.Parse(DateTime.Today.ToString("yyyy"));

        // Event views read the eventbusy_* fields instead of the resource ones, with the same
        // parsing and clamping rules.
        if (Request["eventbusy_day_from"] != null)
        {
            day = int.Parse(Request["eventbusy_day_from"]);
            if (day < 0)
            {
                day = 0;
            }
        }

        if (Request["eventbusy_month_from"] != null)
        {
            month = int.Parse(Request["eventbusy_month_from"]);
            if (month < 0)
            {
                month = 0;
            }
        }

        if (Request["eventbusy_year_from"] != null)
        {
            year = int.Parse(Request["eventbusy_year_from"]);
            if (year < 0)
            {
                year = 0;
            }
        }

        Response.Write("<html><head>");
        Response.Write("<meta http-equiv=\"Content-Type\" content=\"text/html; charset=windows-1251\">");
        Response.Write("<meta http-equiv=\"Pragma\" content=\"no-cache\">");
        Response.Write("<title>IOS - Booking</title>");
        Response.Write("</head>");

        Response.Write("<body marginLeft=0 marginTop=0 marginHeight=0 onload=\"top.document.getElementById('central_frame').style.height=document.body.scrollHeight+40;\">");
        Response.Write("<table align=center width=780 cellspacing=0 cellpadding=0>");
        Response.Write("<tr><td valign=top align=left>");

        // The date form posts back to vieweventgroup with the same group id.
        Response.Write("<form name=\"selectdatebooking\" action=\"" + ScriptSelfName + "\"  method=\"post\">" +
                       "    <input type=hidden name=\"act\" value=\"vieweventgroup\">" +
                       "    <input type=hidden name=\"id\" value=\"" + Convert.ToString(ID) + "\">");

        Response.Write("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width1=\"100%\">" +
                       "  <tr>" +
                       "  <td>" +
                       "<select id=\"eventbusy_day_from\" name=\"eventbusy_day_from\">");
        for (i = 1; i <= 31; i++)
        {
            Response.Write("<option value=\"" + DayOfMonth[i] + "\"");
            if (i == day)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + DayOfMonth[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"eventbusy_month_from\" name=\"eventbusy_month_from\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Convert.ToString(i) + "\"");
            if (i == month)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + MonthNames[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"eventbusy_year_from\" name=\"eventbusy_year_from\">");
        for (i = 1; i <= 11; i++)
        {
            Response.Write("<option value=\"" + Years[i] + "\"");
            if (Convert.ToDouble(Years[i]) == year)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Years[i] + "</option>");
        }
        Response.Write("</select> ");

        Response.Write("<input type=\"submit\" value=\"Show Reservations\"></td></tr>" +
                       "</table>" +
                       "</form>");

        // Navigation works as in the resource views, filling empty hidden fields before
        // submitting.
        Response.Write("<form name=\"selectnextprevdatebooking\" action=\"" + ScriptSelfName + "\" method=\"post\">" +
                       "    <input type=hidden name=\"act\" value=\"vieweventgroup\">" +
                       "    <input type=hidden name=\"id\" value=\"" + Convert.ToString(ID) + "\">" +
                       "    <input type=hidden name=\"eventbusy_day_from\" value=\"\">" +
                       "    <input type=hidden name=\"eventbusy_month_from\" value=\"\">" +
                       "    <input type=hidden name=\"eventbusy_year_from\" value=\"\">");

        // The chosen day is built as text and parsed. A day past the end of its month throws here
        // instead of rolling over.
        FromDate = Convert.ToDateTime(Convert.ToString(day) + "-" + MonthNamesShot[month] + "-" + Convert.ToString(year));
        DateTime din2;
        DateTime din1;
        din2 = FromDate.AddDays(-1);
        din1 = FromDate.AddDays(1);

        Response.Write("<table border=0 cellspacing=0 width=100% align=center> <tr>");
        Response.Write("<tr><td align=left><a style=\"cursor: hand\" OnClick=\"document.selectnextprevdatebooking.eventbusy_day_from.value='" + Convert.ToString(int.Parse(din2.ToString("dd"))) +
                       "';document.selectnextprevdatebooking.eventbusy_month_from.value='" + Convert.ToString(int.Parse(din2.ToString("MM"))) +
                       "';document.selectnextprevdatebooking.eventbusy_year_from.value='" + Convert.ToString(int.Parse(din2.ToString("yyyy"))) +
                       "';document.selectnextprevdatebooking.submit();\" Title=\"Prev Day\"><<<<</a></center></td>");
        Response.Write("<td align=center></td>");
        Response.Write("<td align=right><a style=\"cursor: hand\" OnClick=\"document.selectnextprevdatebooking.eventbusy_day_from.value=" + Convert.ToString(int.Parse(din1.ToString("dd"))) +
                       ";document.selectnextprevdatebooking.eventbusy_month_from.value=" + Convert.ToString(int.Parse(din1.ToString("MM"))) +
                       ";document.selectnextprevdatebooking.eventbusy_year_from.value=" + Convert.ToString(int.Parse(din1.ToString("yyyy"))) +
                       ";document.selectnextprevdatebooking.submit();\" Title=\"Next Day\"> >>>></a></center></td>");
        Response.Write("</tr> </table>");

        Response.Write("</form>");

        // Four connections serve four reader levels: events, intervals, bookings and employees.
        cn1 = new OleDbConnection(myConn1);
        cn1.Open();

        cn2 = new OleDbConnection(myConn2);
        cn2.Open();

        cn3 = new OleDbConnection(myConn3);
        cn3.Open();

        cn4 = new OleDbConnection(myConn4);
        cn4.Open();

        // The weekday filter builds a column name from DayOfWeekNamesFull, so the events table
        // needs one boolean column per day named is plus the full day name, for example isMonday
        // on a Monday.
        myQuery1 = "SELECT id, eventname, numberofpersons FROM tbl_events WHERE groupid=" + Convert.ToString(ID) + " AND is" + DayOfWeekNamesFull[Convert.ToInt32(FromDate.DayOfWeek)] + "=TRUE AND isvisible=TRUE" +
                   " AND isdeleted=FALSE AND (#" + Convert.ToString(int.Parse(FromDate.ToString("dd"))) + "-" + MonthNamesShot[int.Parse(FromDate.ToString("MM"))] + "-" +
                   Convert.ToString(int.Parse(FromDate.ToString("yyyy"))) + "# BETWEEN [eventdatefrom] AND [eventdateto])";

        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();

        if (reader1.HasRows)
        {
            // Each event gets a bold title and its own table of interval rows.
            while (reader1.Read())
            {
                Response.Write("<b>" + reader1.GetString(1) + "</b><br>");
                Response.Write("<table align=center border=0 bordercolor=green cellspacing=1 cellpadding=3 width=100% >" +
                               "<tr><th>ВремяTime" + "<th olspan=6 idth=95% >Имя " +
                               " <th>Таб.Номер <th>Коммент.");

                // The interval query has no ORDER BY, so intervals appear in the order the
                // database returns them.
                myQuery2 = "SELECT id, intervalhourstart, intervalminutestart, intervalhourend, intervalminuteend FROM tbl_eventsintervals WHERE eventid=" + Convert.ToString(reader1.GetInt32(0));

                cmd2 = new OleDbCommand(myQuery2, cn2);
                reader2 = cmd2.ExecuteReader();

                if (reader2.HasRows)
                {
                    while (reader2.Read())
                    {
                        // breakscount counts the bookings of the current interval and is reset for
                        // every interval.
                        breakscount = 0;

                        // Hours and minutes are all zero-padded here, giving labels like
                        // 09.05-10.30, unlike the resource tooltips.
                        if (reader2.GetInt32(1) < 10)
                        {
                            BookingHour_str = "0" + Convert.ToString(reader2.GetInt32(1));
                        }
                        else
                        {
                            BookingHour_str = Convert.ToString(reader2.GetInt32(1));
                        }

                        if (reader2.GetInt32(2) < 10)
                        {
                            BookingMinute_str = "0" + Convert.ToString(reader2.GetInt32(2));
                        }
                        else
                        {
                            BookingMinute_str = Convert.ToString(reader2.GetInt32(2));
                        }

                        if (reader2.GetInt32(3) < 10)
                        {
                            BookingHourEnd_str = "0" + Convert.ToString(reader2.GetInt32(3));
                        }
                        else
                        {
                            BookingHourEnd_str = Convert.ToString(reader2.GetInt32(3));
                        }

                        if (reader2.GetInt32(4) < 10)
                        {
                            BookingMinuteEnd_str = "0" + Convert.ToString(reader2.GetInt32(4));
                        }
                        else
                        {
                            BookingMinuteEnd_str = Convert.ToString(reader2.GetInt32(4));
                        }

                        // Bookings of this event and interval on the chosen date. Each one adds
                        // one to breakscount.
                        myQuery3 = "SELECT id, eventperson, eventbusydescription FROM tbl_eventsbusy WHERE eventid=" + Convert.ToString(reader1.GetInt32(0)) +
                                   " AND eventintervalid=" + Convert.ToString(reader2.GetInt32(0)) +
                                   " AND isdeleted=FALSE" +
                                   " AND #" + Convert.ToString(int.Parse(FromDate.ToString("dd"))) + "-" + MonthNamesShot[int.Parse(FromDate.ToString("MM"))] + "-" +
                                   Convert.ToString(int.Parse(FromDate.ToString("yyyy"))) + "# = [eventbusydate]";

                        cmd3 = new OleDbCommand(myQuery3, cn3);
                        reader3 = cmd3.ExecuteReader();

                        if (reader3.HasRows)
                        {
                            while (reader3.Read())
                            {
                                breakscount = breakscount + 1;

                                myQuery4 = "SELECT id, fname, lname, tabnumber FROM tbl_employers WHERE winlogin=?";

                                cmd4 = new OleDbCommand(myQuery4, cn4);
                                // Looked up by login through a positional parameter on cn4. A
                                // booking whose person is not found still counts toward
                                // breakscount but draws no row.
                                cmd4.Parameters.AddWithValue("?", reader3.GetString(1));
                                reader4 = cmd4.ExecuteReader();

                                if (reader4.HasRows)
                                {
                                    reader4.Read();

                                    // A booked row shows the interval time, the employee's first
                                    // and last name and the number column.
                                    Response.Write("<tr><td bgcolor=lightgrey><table width=100% cellspacing=0 border=0 ><tr><td nowrap>" +
                                                    BookingHour_str + "." + BookingMinute_str + "-" + BookingHourEnd_str + "." + BookingMinuteEnd_str + "</tr></table></td>");
                                    Response.Write("<td bgcolor=lightcoral><a href=\"" + ScriptSelfName + "\">" +
                                                   reader4.GetString(1) + " " + reader4.GetString(2) + "<td align=right bgcolor=lightcoral>&nbsp;" + reader4.GetString(3) + "<td align=right bgcolor=lightcoral>&nbsp; </td>");
                                }
                                reader4.Close();
                            }
                        }

                        // Free places are capacity minus bookings, each drawn as its own row with
                        // a booking link. Example: numberofpersons 5 with 2 bookings draws 2
                        // booked rows and 3 free rows. At or above capacity, no free rows are
                        // drawn.
                        if ((reader1.GetInt32(2) - breakscount) > 0)
                        {
                            // Uses the shared field i as its counter, which is free here because
                            // no outer loop in this method uses it.
                            for (i = 1; i <= (reader1.GetInt32(2) - breakscount); i++)
                            {
                                Response.Write("<tr><td bgcolor=lightgrey><table width=100% cellspacing=0 border=0 ><tr><td nowrap>" +
                                                BookingHour_str + "." + BookingMinute_str + "-" + BookingHourEnd_str + "." + BookingMinuteEnd_str + "</tr></table></td>" +
                                                "<td bgcolor=lightgreen colspan=2>Свободно" +
                                                "<td align=right bgcolor=lightgreen><a href=\"" + ScriptSelfName + "?act=bookevent&id=" +
                                                Convert.ToString(reader1.GetInt32(0)) + "&interval=" + Convert.ToString(reader2.GetInt32(0)) +
                                                "&day=" + Convert.ToString(int.Parse(FromDate.ToString("dd"))) +
                                                "&month=" + Convert.ToString(int.Parse(FromDate.ToString("MM"))) +
                                                "&year=" + Convert.ToString(int.Parse(FromDate.ToString("yyyy"))) +
                                                "&redirect=vieweventgroup\">Зарезервировать</a></td>");
                            }
                        }

                        // Closing reader3 inside the interval loop frees cn3 for the next
                        // interval's booking query.
                        reader3.Close();
                    }
                }
                // Closing reader2 after all intervals frees cn2 for the next event.
                reader2.Close();
                Response.Write("</table>");
            }
        }
        reader1.Close();

        Response.Write("</td></tr></table>");
        Response.Write("</body>");
        Response.Write("</html>");

        // Connections close after the page has been written, in reverse order of opening.
        cn4.Close();
        cn3.Close();
        cn2.Close();
        cn1.Close();
    }

    /// <summary>
    /// Same day view as DisplayEventsGroup but for a single event chosen by id. The weekday flag
    /// and the date range still apply, so on a day the event does not run, the page shows only the
    /// date controls.
    /// </summary>
    public void DisplayEvent(int ID)
    {
        int day;
        int month;
        int year;
        DateTime FromDate;
        int breakscount = 0;
        String BookingHour_str;
        String BookingMinute_str;
        String BookingHourEnd_str;
        String BookingMinuteEnd_str;

        BookingHour_str = "";
        BookingMinute_str = "";
        BookingHourEnd_str = "";
        BookingMinuteEnd_str = "";

        day = 0;
        month = 0;
        year = 0;

        // Same date defaults and parsing as the group event view.
        day = int.Parse(DateTime.Today.ToString("dd"));
        month = int.Parse(DateTime.Today.ToString("MM"));
        year = int.Parse(DateTime.Today.ToString("yyyy"));

        if (Request["eventbusy_day_from"] != null)
        {
            day = int.Parse(Request["eventbusy_day_from"]);
            if (day < 0)
            {
                day = 0;
            }
        }

        if (Request["eventbusy_month_from"] != null)
        {
            month = int.Parse(Request["eventbusy_month_from"]);
            if (month < 0)
            {
                month = 0;
            }
        }

        if (Request["eventbusy_year_from"] != null)
        {
            year = int.Parse(Request["eventbusy_year_from"]);
            if (year < 0)
            {
                year = 0;
            }
        }

        Response.Write("<html><head>");
        Response.Write("<meta http-equiv=\"Content-Type\" content=\"text/html; charset=windows-1251\">");
        Response.Write("<meta http-equiv=\"Pragma\" content=\"no-cache\">");
        Response.Write("<title>IOS - Booking</title>");
        Response.Write("</head>");

        Response.Write("<body marginLeft=0 marginTop=0 marginHeight=0 onload=\"top.document.getElementById('central_frame').style.height=document.body.scrollHeight+40;\">");
        Response.Write("<table align=center width=780 cellspacing=0 cellpadding=0>");
        Response.Write("<tr><td valign=top align=left>");

        // The date form posts back to viewevent with the same event id.
        Response.Write("<form name=\"selectdatebooking\" action=\"" + ScriptSelfName + "\"  method=\"post\">" +
                       "    <input type=hidden name=\"act\" value=\"viewevent\">" +
                       "    <input type=hidden name=\"id\" value=\"" + Convert.ToString(ID) + "\">");

        Response.Write("<table border=\"0\" cellspacing=\"0\" cellpadding=\"0\" width1=\"100%\">" +
                       "  <tr>" +
                       "  <td>" +
                       "<select id=\"eventbusy_day_from\" name=\"eventbusy_day_from\">");
        for (i = 1; i <= 31; i++)
        {
            Response.Write("<option value=\"" + DayOfMonth[i] + "\"");
            if (i == day)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + DayOfMonth[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"eventbusy_month_from\" name=\"eventbusy_month_from\">");
        for (i = 1; i <= 12; i++)
        {
            Response.Write("<option value=\"" + Convert.ToString(i) + "\"");
            if (i == month)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + MonthNames[i] + "</option>");
        }
        Response.Write("			</select>");

        Response.Write(" <select id=\"eventbusy_year_from\" name=\"eventbusy_year_from\">");
        for (i = 1; i <= 11; i++)
        {
            Response.Write("<option value=\"" + Years[i] + "\"");
            if (Convert.ToDouble(Years[i]) == year)
            {
                Response.Write(" selected");
            }
            Response.Write(">" + Years[i] + "</option>");
        }
        Response.Write("</select> ");

        Response.Write("<input type=\"submit\" value=\"Show Reservations\"></td></tr>" +
                       "</table>" +
                       "</form>");

        Response.Write("<form name=\"selectnextprevdatebooking\" action=\"" + ScriptSelfName + "\" method=\"post\">" +
                       "    <input type=hidden name=\"act\" value=\"viewevent\">" +
                       "    <input type=hidden name=\"id\" value=\"" + Convert.ToString(ID) + "\">" +
                       "    <input type=hidden name=\"eventbusy_day_from\" value=\"\">" +
                       "    <input type=hidden name=\"eventbusy_month_from\" value=\"\">" +
                       "    <input type=hidden name=\"eventbusy_year_from\" value=\"\">");

        // A day past the end of its month throws when parsed.
        FromDate = Convert.ToDateTime(Convert.ToString(day) + "-" + MonthNamesShot[month] + "-" + Convert.ToString(year));
        DateTime din2;
        DateTime din1;
        din2 = FromDate.AddDays(-1);
        din1 = FromDate.AddDays(1);

        Response.Write("<table border=0 cellspacing=0 width=100% align=center> <tr>");
        Response.Write("<tr><td align=left><a style=\"cursor: hand\" OnClick=\"document.selectnextprevdatebooking.eventbusy_day_from.value='" + Convert.ToString(int.Parse(din2.ToString("dd"))) +
                       "';document.selectnextprevdatebooking.eventbusy_month_from.value='" + Convert.ToString(int.Parse(din2.ToString("MM"))) +
                       "';document.selectnextprevdatebooking.eventbusy_year_from.value='" + Convert.ToString(int.Parse(din2.ToString("yyyy"))) +
                       "';document.selectnextprevdatebooking.submit();\" Title=\"Prev Day\"><<<<</a></center></td>");
        Response.Write("<td align=center></td>");
        Response.Write("<td align=right><a style=\"cursor: hand\" OnClick=\"document.selectnextprevdatebooking.eventbusy_day_from.value=" + Convert.ToString(int.Parse(din1.ToString("dd"))) +
                       ";document.selectnextprevdatebooking.eventbusy_month_from.value=" + Convert.ToString(int.Parse(din1.ToString("MM"))) +
                       ";document.selectnextprevdatebooking.eventbusy_year_from.value=" + Convert.ToString(int.Parse(din1.ToString("yyyy"))) +
                       ";document.selectnextprevdatebooking.submit();\" Title=\"Next Day\"> >>>></a></center></td>");
        Response.Write("</tr> </table>");

        Response.Write("</form>");

        cn1 = new OleDbConnection(myConn1);
        cn1.Open();

        cn2 = new OleDbConnection(myConn2);
        cn2.Open();

        cn3 = new OleDbConnection(myConn3);
        cn3.Open();

        cn4 = new OleDbConnection(myConn4);
        cn4.Open();

        // Filters by event id instead of group id; otherwise the query matches the group view.
        myQuery1 = "SELECT id, eventname, numberofpersons FROM tbl_events WHERE id=" + Convert.ToString(ID) + " AND is" + DayOfWeekNamesFull[Convert.ToInt32(FromDate.DayOfWeek)] + "=TRUE AND isvisible=TRUE" +
                   " AND isdeleted=FALSE AND (#" + Convert.ToString(int.Parse(FromDate.ToString("dd"))) + "-" + MonthNamesShot[int.Parse(FromDate.ToString("MM"))] + "-" +
                   Convert.ToString(int.Parse(FromDate.ToString("yyyy"))) + "# BETWEEN [eventdatefrom] AND [eventdateto])";

        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();

        if (reader1.HasRows)
        {
            while (reader1.Read())
            {
                Response.Write("<b>" + reader1.GetString(1) + "</b><br>");
                Response.Write("<table align=center border=0 bordercolor=green cellspacing=1 cellpadding=3 width=100% >" +
                               "<tr><th>ВремяTime" + "<th olspan=6 idth=95% >Имя " +
                               " <th>Таб.Номер <th>Коммент.");

                // Intervals of this event, with booked and free rows built as in the group view.
                myQuery2 = "SELECT id, intervalhourstart, intervalminutestart, intervalhourend, intervalminuteend FROM tbl_eventsintervals WHERE eventid=" + Convert.ToString(reader1.GetInt32(0));

                cmd2 = new OleDbCommand(myQuery2, cn2);
                reader2 = cmd2.ExecuteReader();

                if (reader2.HasRows)
                {
                    while (reader2.Read())
                    {
                        breakscount = 0;

                        if (reader2.GetInt32(1) < 10)
                        {
                            BookingHour_str = "0" + Convert.ToString(reader2.GetInt32(1));
                        }
                        else
                        {
                            BookingHour_str = Convert.ToString(reader2.GetInt32(1));
                        }

                        if (reader2.GetInt32(2) < 10)
                        {
                            BookingMinute_str = "0" + Convert.ToString(reader2.GetInt32(2));
                        }
                        else
                        {
                            BookingMinute_str = Convert.ToString(reader2.GetInt32(2));
                        }

                        if (reader2.GetInt32(3) < 10)
                        {
                            BookingHourEnd_str = "0" + Convert.ToString(reader2.GetInt32(3));
                        }
                        else
                        {
                            BookingHourEnd_str = Convert.ToString(reader2.GetInt32(3));
                        }

                        if (reader2.GetInt32(4) < 10)
                        {
                            BookingMinuteEnd_str = "0" + Convert.ToString(reader2.GetInt32(4));
                        }
                        else
                        {
                            BookingMinuteEnd_str = Convert.ToString(reader2.GetInt32(4));
                        }

                        // Bookings of this event and interval on the chosen day, counted in
                        // breakscount.
                        myQuery3 = "SELECT id, eventperson, eventbusydescription FROM tbl_eventsbusy WHERE eventid=" + Convert.ToString(reader1.GetInt32(0)) +
                                   " AND eventintervalid=" + Convert.ToString(reader2.GetInt32(0)) +
                                   " AND isdeleted=FALSE" +
                                   " AND #" + Convert.ToString(int.Parse(FromDate.ToString("dd"))) + "-" + MonthNamesShot[int.Parse(FromDate.ToString("MM"))] + "-" +
                                   Convert.ToString(int.Parse(FromDate.ToString("yyyy"))) + "# = [eventbusydate]";

                        cmd3 = new OleDbCommand(myQuery3, cn3);
                        reader3 = cmd3.ExecuteReader();

                        if (reader3.HasRows)
                        {
                            while (reader3.Read())
                            {
                                breakscount = breakscount + 1;

                                // The employee lookup runs on cn4 while the three outer readers
                                // are open.
                                myQuery4 = "SELECT id, fname, lname, tabnumber FROM tbl_employers WHERE winlogin=?";

                                cmd4 = new OleDbCommand(myQuery4, cn4);
                                cmd4.Parameters.AddWithValue("?", reader3.GetString(1));
                                reader4 = cmd4.ExecuteReader();

                                if (reader4.HasRows)
                                {
                                    reader4.Read();

                                    Response.Write("<tr><td bgcolor=lightgrey><table width=100% cellspacing=0 border=0 ><tr><td nowrap>" +
                                                    BookingHour_str + "." + BookingMinute_str + "-" + BookingHourEnd_str + "." + BookingMinuteEnd_str + "</tr></table></td>");
                                    Response.Write("<td bgcolor=lightcoral><a href=\"" + ScriptSelfName + "\">" +
                                                   reader4.GetString(1) + " " + reader4.GetString(2) + "<td align=right bgcolor=lightcoral>&nbsp;" + reader4.GetString(3) + "<td align=right bgcolor=lightcoral>&nbsp; </td>");
                                }
                                reader4.Close();
                            }
                        }

                        // Free places are capacity minus the bookings found, as in the group view.
                        if ((reader1.GetInt32(2) - breakscount) > 0)
                        {
                            // Free rows link back with redirect=vieweventgroup, so a booking made
                            // from this page returns to the event's group view, not to this page.
                            for (i = 1; i <= (reader1.GetInt32(2) - breakscount); i++)
                            {
                                Response.Write("<tr><td bgcolor=lightgrey><table width=100% cellspacing=0 border=0 ><tr><td nowrap>" +
                                                BookingHour_str + "." + BookingMinute_str + "-" + BookingHourEnd_str + "." + BookingMinuteEnd_str + "</tr></table></td>" +
                                                "<td bgcolor=lightgreen colspan=2>Free" +
                                                "<td align=right bgcolor=lightgreen><a href=\"" + ScriptSelfName + "?act=bookevent&id=" +
                                                Convert.ToString(reader1.GetInt32(0)) + "&interval=" + Convert.ToString(reader2.GetInt32(0)) +
                                                "&day=" + Convert.ToString(int.Parse(FromDate.ToString("dd"))) +
                                                "&month=" + Convert.ToString(int.Parse(FromDate.ToString("MM"))) +
                                                "&year=" + Convert.ToString(int.Parse(FromDate.ToString("yyyy"))) +
                                                "&redirect=vieweventgroup\">book me here</a></td>");
                            }
                        }

                        // The booking reader closes for each interval so that cn3 can be reused.
                        reader3.Close();
                    }
                }
                reader2.Close();
                Response.Write("</table>");
            }
        }
        reader1.Close();

        Response.Write("</td></tr></table>");
        Response.Write("</body>");
        Response.Write("</html>");

        cn4.Close();
        cn3.Close();
        cn2.Close();
        cn1.Close();
    }

    /// <summary>
    /// Books the current user into one interval of an event on one date if places remain. The
    /// values come from a free-row link, and ID is the event id. The capacity check and the insert
    /// run on separately opened connections.
    /// </summary>
    public void SubmitNewReservationEventBtn(int ID, String Redirect)
    {
        int day;
        int month;
        int year;
        String BookingPerson;
        int interval;
        String BookingFromDate;

        // interval, day, month and year come from the link's query string, with the same rules for
        // absent, negative and non-numeric values as elsewhere.
        if (Request["interval"] != null)
        {
            interval = int.Parse(Request["interval"]);
            if (interval < 0)
            {
                interval = 0;
            }
        }
        else
        {
            interval = 0;
        }

        if (Request["day"] != null)
        {
            day = int.Parse(Request["day"]);
            if (day < 0)
            {
                day = 0;
            }
        }
        else
        {
            day = 0;
        }

        if (Request["month"] != null)
        {
            month = int.Parse(Request["month"]);
            if (month < 0)
            {
                month = 0;
            }
        }
        else
        {
            month = 0;
        }

        if (Request["year"] != null)
        {
            year = int.Parse(Request["year"]);
            if (year < 0)
            {
                year = 0;
            }
        }
        else
        {
            year = 0;
        }

        // Date literal for the insert. The check queries splice the same date parts in directly.
        BookingFromDate = "#" + Convert.ToString(day) + "-" + MonthNamesShot[month] + "-" + Convert.ToString(year) + "#";

        // Anonymous users are stored with the &nbsp; placeholder as the person.
        BookingPerson = "&nbsp;";
        if (Strings.Len(HttpContext.Current.User.Identity.Name) > 0)
        {
            BookingPerson = HttpContext.Current.User.Identity.Name;
        }

        // Busy starts true, so if the event is deleted or the date is outside its range, nothing
        // is inserted and Event busy is shown.
        bool Busy = true;
        int GroupID = 0;

        cn1 = new OleDbConnection(myConn1);
        cn1.Open();

        cn2 = new OleDbConnection(myConn2);
        cn2.Open();

        // Fetches the capacity and group id when the date lies within the event's date range.
        myQuery1 = "SELECT id, numberofpersons, groupid FROM tbl_events WHERE id=" + Convert.ToString(ID) + " AND isdeleted=FALSE" +
                   " AND (#" + Convert.ToString(day) + "-" + MonthNamesShot[month] + "-" +
                   Convert.ToString(year) + "# BETWEEN [eventdatefrom] AND [eventdateto])";

        cmd1 = new OleDbCommand(myQuery1, cn1);
        reader1 = cmd1.ExecuteReader();

        if (reader1.HasRows)
        {
            reader1.Read();

            // The group id is kept for the vieweventgroup redirect after a successful booking.
            GroupID = reader1.GetInt32(2);

            // Counts existing bookings for this event, interval and date.
            myQuery2 = "SELECT count(*) FROM tbl_eventsbusy WHERE eventid=" + Convert.ToString(ID) +
                       " AND eventintervalid=" + Convert.ToString(interval) +
                       " AND isdeleted=FALSE" +
                       " AND #" + Convert.ToString(day) + "-" + MonthNamesShot[month] + "-" +
                       Convert.ToString(year) + "# = [eventbusydate]";

            cmd2 = new OleDbCommand(myQuery2, cn2);
            reader2 = cmd2.ExecuteReader();

            if (reader2.HasRows)
            {
                reader2.Read();

                // The slot is full when the count has reached capacity. Example: capacity 3 with 3
                // bookings is busy, while 2 bookings let the insert go ahead and make 3.
                if (reader2.GetInt32(0) >= reader1.GetInt32(1))
                {
                    Busy = true;
                }
                else
                {
                    Busy = false;
                }
            }
            else
            {
                Busy = false;
            }

            reader2.Close();

        }
        reader1.Close();

        // Both connections close before the insert, which opens cn1 again.
        cn2.Close();
        cn1.Close();

        if (!Busy)
        {
            cn1 = new OleDbConnection(myConn1);
            cn1.Open();

            // Only the person goes through a parameter. The ids and the date are spliced in, and
            // the description is the literal placeholder.
            myQuery1 = "INSERT INTO tbl_eventsbusy (eventid, eventintervalid, eventperson, eventbusydescription, eventbusydate) VALUES (" +
                       Convert.ToString(ID) + ", " + Convert.ToString(interval) + ", ?, '&nbsp;', " + BookingFromDate + ")";

            cmd1 = new OleDbCommand(myQuery1, cn1);
            cmd1.Parameters.AddWithValue("?", BookingPerson);
            cmd1.ExecuteNonQuery();

            cn1.Close();

            // vieweventgroup returns to the group using the group id read during the check,
            // viewevent returns to the event, and anything else goes to the menu.
            if (String.Compare(Redirect, "vieweventgroup") == 0)
            {
                Response.Redirect(ScriptSelfName + "?act=vieweventgroup&id=" + Convert.ToString(GroupID));
            }
            else if (String.Compare(Redirect, "viewevent") == 0)
            {
                Response.Redirect(ScriptSelfName + "?act=viewevent&id=" + Convert.ToString(ID));
            }
            else
            {
                Response.Redirect(ScriptSelfName);
            }
        }
        else
        {
            // The message is written without a redirect, so the user stays on a bare response.
            Response.Write("Event busy");
        }
    }
}
