/*
 * Drives the suggestion box through a subclass that feeds it characters and key presses directly,
 * then reads the suggestion list the box adds to its form. Open builds a shown form with two
 * lookup tables and two hooked keys. Each test types, checks the listed items, accepts one with a
 * hooked key and checks the resulting text, and its using block disposes the form.
 */
using System.Data;
using System.Linq;
using System.Windows.Forms;
using CustomizedControls;
using Xunit;

namespace Desktop.Tests
{
    /// <summary>The To/Cc box: typing part of an entry lists the matching ones; a hooked key accepts one.</summary>
    public class SuggestionBoxTests
    {
        /// <summary>The box with the keyboard of a user who types at the end of the text.</summary>
        class TypedBox : WRichTextBox
        {
            /// <summary>
            /// Appends one character at a time and moves the caret after it before raising KeyUp,
            /// leaving the text and caret as a typist would. Keys.A is used because it is not one
            /// of the hooked keys.
            /// </summary>
            public void Type(string sText)
            {
                foreach (char c in sText)
                {
                    Text += c;
                    SelectionStart = Text.Length;
                    OnKeyUp(new KeyEventArgs(Keys.A));
                }
            }

            /// <summary>
            /// Raises KeyDown, then KeyUp, with one event args object, the order a real press
            /// produces.
            /// </summary>
            public void Press(Keys eKey)
            {
                KeyEventArgs e = new KeyEventArgs(eKey);
                OnKeyDown(e);
                OnKeyUp(e);
            }
        }

        static Form Open(out TypedBox oBox)
        {
            DataTable oEntries = new DataTable();
            oEntries.Columns.Add("LOGIN_NAME");
            oEntries.Columns.Add("DISPLAY_NAME");
            oEntries.Rows.Add("asmith", "asmith(Alice Smith)");
            oEntries.Rows.Add("bjones", "bjones(Bob Jones)");
            oEntries.Rows.Add("SALES", "+SALES");
            // A user is tied to a group through USER_GROUP_DESC, which equals the group's display
            // text, +SALES, so cdoe can be listed under it.
            DataTable oGroupUsers = new DataTable();
            oGroupUsers.Columns.Add("LOGIN_NAME");
            oGroupUsers.Columns.Add("DISPLAY_NAME");
            oGroupUsers.Columns.Add("USER_GROUP_DESC");
            oGroupUsers.Rows.Add("cdoe", "cdoe(Carol Doe)", "+SALES");

            Form oForm = new Form();
            oBox = new TypedBox { Width = 300, ValueMember = "LOGIN_NAME", DisplayMember = "DISPLAY_NAME", SuggestionData = oEntries, SuggestionUserData = oGroupUsers };
            oBox.HookedKeys.Add(Keys.OemSemicolon);
            oBox.HookedKeys.Add(Keys.Return);
            oForm.Controls.Add(oBox);
            oForm.Show();
            Application.DoEvents();
            return oForm;
        }

        /// <summary>The suggestion list, which the box puts on its form when it first shows it.</summary>
        static ListBox List(TypedBox oBox)
        {
            // The search is recursive, and indexing the first match throws if the box has not yet
            // added its list, so call this only after typing.
            return (ListBox)oBox.FindForm().Controls.Find("lstSuggestion", true)[0];
        }

        [Fact]
        public void Part_of_a_login_lists_the_matching_entry_and_a_hooked_key_appends_it_with_the_separator()
        {
            using (Open(out TypedBox oBox))
            {
                // A finished entry and its separator come before the typed part, and upper-case
                // SMI still finds asmith.
                oBox.Text = "bjones(Bob Jones);";
                oBox.Type("SMI");
                ListBox oList = List(oBox);
                Assert.True(oList.Visible);
                Assert.Equal(new[] { "asmith(Alice Smith)" }, oList.Items.Cast<string>());

                oBox.Press(Keys.Return);

                // The typed SMI is replaced by the chosen display text plus the separator.
                Assert.Equal("bjones(Bob Jones);asmith(Alice Smith);", oBox.Text);
                Assert.False(oList.Visible);
            }
        }

        [Fact]
        public void Part_of_a_group_lists_the_group_and_its_users_and_nothing_matching_lists_nothing()
        {
            using (Open(out TypedBox oBox))
            {
                oBox.Type("sal");
                ListBox oList = List(oBox);
                Assert.Equal(new[] { "+SALES", "cdoe(Carol Doe)" }, oList.Items.Cast<string>());

                // Down moves the choice from the group to cdoe, so the semicolon replaces the
                // typed sal with cdoe's display text.
                oBox.Press(Keys.Down);
                oBox.Press(Keys.OemSemicolon);
                Assert.Equal("cdoe(Carol Doe);", oBox.Text);

                oBox.Type("xyz");
                // With no match the list hides, and the typed text stays after the separator.
                Assert.False(oList.Visible);
                Assert.Equal("cdoe(Carol Doe);xyz", oBox.Text);
            }
        }
    }
}
