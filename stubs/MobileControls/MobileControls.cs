// Stand-in for System.Web.UI.MobileControls (System.Web.Mobile), which Mono ships empty and no
// package registry serves. It is not that library: it holds only the members that the mobile site
// uses, built on System.Web's own page and controls. A MobilePage renders only its active Form.
using System;
using System.Collections;
using System.Data;
using System.Linq;
using System.Web.UI;
using System.Web.UI.HtmlControls;

namespace System.Web.UI.MobileControls
{
    /// <summary>
    /// ActiveForm reads the form ID saved in view state and falls back to the first Form child, and
    /// Render writes every child that is not a Form plus that one form. ObjectList copies its bound
    /// table into view state at DataBind, so a command link's postback can rebuild the chosen row
    /// without binding again.
    /// </summary>
    public class MobilePage : Page
    {
        // The active form is kept in view state; a form that becomes active raises Activate.
        public Form ActiveForm
        {
            get
            {
                var id = (string)ViewState["ActiveForm"];
                return id != null ? (Form)FindControl(id) : Controls.OfType<Form>().First();
            }
            set
            {
                var old = ActiveForm;
                ViewState["ActiveForm"] = value.ID;
                if (old != value) value.OnActivate();
            }
        }

        public void RedirectToMobilePage(string url)
        {
            Response.Redirect(url);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            var active = ActiveForm;
            foreach (Control control in Controls)
                if (!(control is Form) || control == active) control.RenderControl(writer);
        }
    }

    public class Form : HtmlForm
    {
        public event EventHandler Activate;

        internal void OnActivate()
        {
            Activate?.Invoke(this, EventArgs.Empty);
        }
    }

    public class Label : WebControls.Label { }

    public class TextBox : WebControls.TextBox { }

    public class Command : WebControls.Button { }

    public class RequiredFieldValidator : WebControls.RequiredFieldValidator { }

    public class RangeValidator : WebControls.RangeValidator { }

    public class SelectionList : WebControls.DropDownList
    {
        /// <summary>
        /// Selection returns a System.Web ListItem here, whereas the real SelectionList returns a
        /// MobileListItem.
        /// </summary>
        public WebControls.ListItem Selection => SelectedItem;
    }

    public class ObjectListCommand
    {
        public string Name { get; set; }
        public string Text { get; set; }
    }

    public class ObjectListItem
    {
        private readonly string[] fields, values;

        internal ObjectListItem(string[] fields, string[] values)
        {
            this.fields = fields;
            this.values = values;
        }

        public string this[string field] => values[Array.IndexOf(fields, field)];
    }

    public class ObjectListCommandEventArgs : WebControls.CommandEventArgs
    {
        public ObjectListCommandEventArgs(ObjectListItem item, string commandName) : base(commandName, null)
        {
            ListItem = item;
        }

        public ObjectListItem ListItem { get; }
    }

    public class ObjectListControlBuilder : ControlBuilder
    {
        public override Type GetChildControlType(string tagName, IDictionary attribs) =>
            string.Equals(tagName, "Command", StringComparison.OrdinalIgnoreCase) ? typeof(ObjectListCommand) : null;

        public override bool AllowWhitespaceLiterals() => false;
    }

    // Shows every row of the bound table with all its fields and the list's commands; the fields
    // and values are kept in view state, so a command names its item on the postback.
    [ParseChildren(false), ControlBuilder(typeof(ObjectListControlBuilder))]
    public class ObjectList : Control, IPostBackEventHandler
    {
        private readonly ArrayList commands = new ArrayList();

        public object DataSource { get; set; }
        public string DataMember { get; set; }
        public event EventHandler<ObjectListCommandEventArgs> ItemCommand;

        private string[] Fields => (string[])ViewState["Fields"];
        private ArrayList Items => (ArrayList)ViewState["Items"];

        protected override void AddParsedSubObject(object obj)
        {
            if (obj is ObjectListCommand) commands.Add(obj);
        }

        public override void DataBind()
        {
            var table = ((DataSet)DataSource).Tables[DataMember];
            ViewState["Fields"] = table.Columns.Cast<DataColumn>().Select(c => c.ColumnName).ToArray();
            var items = new ArrayList();
            foreach (DataRow row in table.Rows)
                items.Add(row.ItemArray.Select(v => v.ToString()).ToArray());
            ViewState["Items"] = items;
        }

        protected override void Render(HtmlTextWriter writer)
        {
            if (Items == null) return;
            writer.Write("<table id=\"" + ClientID + "\"><tr>");
            foreach (var field in Fields) writer.Write("<th>" + HttpUtility.HtmlEncode(field) + "</th>");
            writer.Write("</tr>");
            for (int i = 0; i < Items.Count; i++)
            {
                writer.Write("<tr>");
                foreach (var value in (string[])Items[i]) writer.Write("<td>" + HttpUtility.HtmlEncode(value) + "</td>");
                foreach (ObjectListCommand command in commands)
                    writer.Write("<td><a href=\"" + HttpUtility.HtmlAttributeEncode(Page.ClientScript.GetPostBackClientHyperlink(this, command.Name + "," + i)) +
                        "\">" + HttpUtility.HtmlEncode(command.Text) + "</a></td>");
                writer.Write("</tr>");
            }
            writer.Write("</table>");
        }

        public void RaisePostBackEvent(string eventArgument)
        {
            var parts = eventArgument.Split(',');
            var item = new ObjectListItem(Fields, (string[])Items[int.Parse(parts[1])]);
            ItemCommand?.Invoke(this, new ObjectListCommandEventArgs(item, parts[0]));
        }
    }
}
