/*
 * Clicks each of the form's two print buttons and checks that either one writes the same two-page
 * job to a fresh file.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Cp780LibCS_TEST;
using Xunit;

namespace Cp780Tests
{
    public class Form1Tests
    {
        [Theory]
        [InlineData("Print Start")]
        [InlineData("Disp Dlg")]
        public void ButtonPrintsTheTwoPageJob(string button)
        {
            string output = Printer.NewOutput();
            using (Form1 form = new Form1())
            {
                form.Show();
                // Single fails the test if no button, or more than one, has this text.
                form.Controls.OfType<Button>().Single(b => b.Text == button).PerformClick();
            }

            Assert.Equal(Printer.TwoPageJob, File.ReadAllLines(output));
        }
    }
}
