/*
 * Edits one tool's position, name, material, life and tool-change choice in a modal dialog, and
 * reports whether anything changed. The caller fills the tool-change list with SetComboBox and the
 * other fields with SetValues. SetValues also keeps a text snapshot of the starting values in
 * m_toolParameter. On OK, or on Enter in a field, OK_Click compares each control with that
 * snapshot, copies any differing values into it and sets m_changedValues. After the dialog closes,
 * GetValues returns position, name, material and life from the controls. It takes the tool-change
 * choice from the snapshot, so that value reflects the last OK_Click.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ToolAdministrator
{
    public class ToolParameterForm : Form
    {
        /// <summary>
        /// Every value is kept as text, so OK_Click can compare it directly with control text and
        /// the validators can put back the last accepted text.
        /// </summary>
        struct ToolParameter
        {
            public string ToolPosition;
            public string ToolMaterial;
            public string ToolName;
            public string ToolChangedPos;
            public string ToolLife;
        }

        /// <summary>
        /// Starts as the values given to SetValues and is overwritten by OK_Click with accepted
        /// control values; the KeyPress and Leave validators restore bad input from it.
        /// </summary>
        private ToolParameter m_toolParameter;
        /// <summary>
        /// Starts false and is only ever set to true, by OK_Click, when a control differs from the
        /// snapshot or when no tool-change item is selected.
        /// </summary>
        public bool m_changedValues { get; set; }

        private IContainer components = null;
        private Label ToolPosition_label;
        private Label ToolName_label;
        private Label ToolMaterial_label;
        private Label ToolLife_label;
        private Label ToolChange_label;
        private TextBox ToolPosition_TextBox;
        private TextBox ToolName_TextBox;
        private TextBox ToolLife_TextBox;
        private Button OK;
        private Button Cancel;
        private ComboBox ToolChange_comboBox;
        private ComboBox ToolMaterial_comboBox;

        public ToolParameterForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Puts "No" at index 0 and the given numbers after it, so in_index counts within in_value
        /// and is shifted by one. For example, in_value {3, 7} with in_index 1 selects 7 at list
        /// index 2, and in_index -1 selects "No". An empty array selects "No".
        /// </summary>
        public void SetComboBox(int[] in_value, int in_index)
        {
            ToolChange_comboBox.Items.Add("No");

            if (in_value.Length == 0)
            {
                ToolChange_comboBox.SelectedIndex = 0;
                return;
            }

            for (int i = 0; i < in_value.Length; ++i)
            {
                ToolChange_comboBox.Items.Add(in_value[i]);
            }

            if (ToolChange_comboBox.Items.Count != 0)
            {
                ToolChange_comboBox.SelectedIndex = in_index + 1;
            }
        }

        /// <summary>
        /// Call before showing the dialog; the tool-change list is left to SetComboBox. The
        /// snapshot stores in_changedTool as its number text, so a tool with no change is stored as
        /// "0".
        /// </summary>
        public void SetValues(int in_pos, string in_material, string in_name, int in_changedTool, int in_life)
        {
            bool exist_material = false;

            m_toolParameter.ToolPosition = in_pos.ToString();
            m_toolParameter.ToolMaterial = in_material;
            m_toolParameter.ToolName = in_name;
            m_toolParameter.ToolLife = in_life.ToString();
            m_toolParameter.ToolChangedPos = in_changedTool.ToString();

            ToolPosition_TextBox.Text = in_pos.ToString();

            // Materials are matched case-insensitively against the fixed list from
            // InitializeComponent, and an unlisted name falls back to "Unknown". The snapshot
            // keeps the given name, so an unlisted name, or a case-only match such as "wax"
            // against "Wax", makes OK_Click record a change.
            for (int i = 0; i < ToolMaterial_comboBox.Items.Count; ++i )
            {
                if (String.Compare(ToolMaterial_comboBox.Items[i].ToString(), in_material, true) == 0)
                {
                    exist_material = true;
                    ToolMaterial_comboBox.SelectedIndex = i;
                    break;
                }
            }

            if (exist_material == false)
            {
                for (int i = 0; i < ToolMaterial_comboBox.Items.Count; ++i)
                {
                    if (String.Compare(ToolMaterial_comboBox.Items[i].ToString(), "Unknown", true) == 0)
                    {
                        ToolMaterial_comboBox.SelectedIndex = i;
                        break;
                    }
                }
            }

            ToolName_TextBox.Text = in_name;

            ToolLife_TextBox.Text = in_life.ToString();
        }

        /// <summary>
        /// Read after the dialog closes. int.Parse and Convert.ToInt32 throw on non-numeric text,
        /// so position and life rely on the validators having restored bad input. The tool-change
        /// value comes from the snapshot: "No" maps to 0, and any other text is converted, so a "0"
        /// stored by SetValues also gives 0.
        /// </summary>
        public void GetValues(ref int in_pos, ref string in_material, ref string in_name, ref int in_changedTool, ref int in_life)
        {
            in_pos = int.Parse(ToolPosition_TextBox.Text);
            in_name = ToolName_TextBox.Text;

            if (String.Compare(m_toolParameter.ToolChangedPos, "No", true) == 0)
            {
                in_changedTool = 0;
            }
            else
            {
                in_changedTool = Convert.ToInt32(m_toolParameter.ToolChangedPos);
            }

            if (ToolMaterial_comboBox.SelectedItem != null)
            {
                in_material = ToolMaterial_comboBox.SelectedItem.ToString();
            }
            else
            {
                in_material = "Unknown";
            }

            in_life = Convert.ToInt32(ToolLife_TextBox.Text);
        }

        /// <summary>
        /// Only fields that differ are copied into the snapshot, and each copy sets
        /// m_changedValues; material is compared only when an item is selected.
        /// </summary>
        private void OK_Click(object sender, EventArgs e)
        {
            if (m_toolParameter.ToolPosition != ToolPosition_TextBox.Text)
            {
                m_toolParameter.ToolPosition = ToolPosition_TextBox.Text;
                m_changedValues = true;
            }

            if ((ToolMaterial_comboBox.SelectedItem != null) && (m_toolParameter.ToolMaterial != ToolMaterial_comboBox.SelectedItem.ToString()))
            {
                m_toolParameter.ToolMaterial = ToolMaterial_comboBox.SelectedItem.ToString();
                m_changedValues = true;
            }

            if (m_toolParameter.ToolName != ToolName_TextBox.Text)
            {
                m_toolParameter.ToolName = ToolName_TextBox.Text;
                m_changedValues = true;
            }

            if (m_toolParameter.ToolLife != ToolLife_TextBox.Text)
            {
                m_toolParameter.ToolLife = ToolLife_TextBox.Text;
                m_changedValues = true;
            }

            // The first condition treats the "0" from SetValues and the "No" item as the same
            // choice, so keeping "No" for such a tool is not a change. Any other differing
            // selection, "No" included, is stored as its text.
            if (ToolChange_comboBox.SelectedItem != null)
            {
                if ((m_toolParameter.ToolChangedPos != "0" || ToolChange_comboBox.SelectedItem.ToString() != "No") &&
                     m_toolParameter.ToolChangedPos != ToolChange_comboBox.SelectedItem.ToString())
                {
                    m_toolParameter.ToolChangedPos = ToolChange_comboBox.SelectedItem.ToString();
                    m_changedValues = true;
                }                
            }
            else
            {
                m_toolParameter.ToolChangedPos = "0";
                m_changedValues = true;
            }

            // Simulate the OK_Button click.
            this.DialogResult = DialogResult.OK;
            Close();            
        }

        private void Cancel_Click(object sender, EventArgs e)
        {
            // Simulate the Cancel_Button click.
            this.DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Enter accepts the position only if it parses and lies between 1 and 15, then submits
        /// like OK. Otherwise it warns, restores the snapshot text and keeps focus in the box.
        /// </summary>
        private void ToolPosition_TextBox_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
			int result;
            if (e.KeyChar == (char)Keys.Return)
            {
                if (!Int32.TryParse(ToolPosition_TextBox.Text, out result))
                {
                    MessageBox.Show("The tool position value must be a number", "Warning");
                    ToolPosition_TextBox.Text = m_toolParameter.ToolPosition;
                    this.ActiveControl = ToolPosition_TextBox;
                }
                else if (int.Parse(ToolPosition_TextBox.Text) < 1 ||
                         int.Parse(ToolPosition_TextBox.Text) > 15)
                {
                    MessageBox.Show("The tool position value must be a number between 1 and 15", "Warning");
                    ToolPosition_TextBox.Text = m_toolParameter.ToolPosition;
                    this.ActiveControl = ToolPosition_TextBox;
                }
                else                    
                {
                    OK_Click(sender, e);
                }
            }
        }

        /// <summary>
        /// Enter submits at once, since the name has no check.
        /// </summary>
        private void ToolName_TextBox_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)Keys.Return)
            {
                OK_Click(sender, e);
            }
        }

        private void ToolMaterial_TextBox_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)Keys.Return)
            {
                OK_Click(sender, e);
            }
        }

        /// <summary>
        /// Enter submits only if the life parses and is at least 1, so 1 itself passes. Bad input
        /// is replaced with the snapshot text and focus stays in the box.
        /// </summary>
        private void ToolLife_TextBox_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
			int result;
            if (e.KeyChar == (char)Keys.Return)
            {
                if (!Int32.TryParse(ToolLife_TextBox.Text, out result))
                {
                    MessageBox.Show("The tool life value must be a number", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    ToolLife_TextBox.Text = m_toolParameter.ToolLife;
                    this.ActiveControl = ToolLife_TextBox;
                    return;
                }
                else if (int.Parse(ToolLife_TextBox.Text) < 1)
                {
                    MessageBox.Show("The tool life value must be a number greater than 1", "Warning");
                    ToolLife_TextBox.Text = m_toolParameter.ToolLife;
                    this.ActiveControl = ToolLife_TextBox;
                    return;
                }

                OK_Click(sender, e);
            }
        }

        /// <summary>
        /// Enter in the tool-change list submits with the current selection.
        /// </summary>
        private void ToolChange_comboBox_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)Keys.Return)
            {
                OK_Click(sender, e);
            }
        }

        /// <summary>
        /// Runs the same checks as the Enter handler when focus leaves the box, but a valid value
        /// does not submit.
        /// </summary>
        private void ToolPosition_TextBox_Leave(object sender, EventArgs e)
        {
			int result;
            if (!Int32.TryParse(ToolPosition_TextBox.Text, out result))
             {
                 MessageBox.Show("The tool position value must be a number", "Warning");
                 ToolPosition_TextBox.Text = m_toolParameter.ToolPosition;
                 this.ActiveControl = ToolPosition_TextBox;
             }
             else if (int.Parse(ToolPosition_TextBox.Text) < 1 ||
                      int.Parse(ToolPosition_TextBox.Text) > 15)
             {
                    MessageBox.Show("The tool position value must be a number between 1 and 15", "Warning");
                    ToolPosition_TextBox.Text = m_toolParameter.ToolPosition;
                    this.ActiveControl = ToolPosition_TextBox;
                    return;
             }
        }

        /// <summary>
        /// Applies the life check from the Enter handler on focus loss, without submitting.
        /// </summary>
        private void ToolLife_TextBox_Leave(object sender, EventArgs e)
        {
			int result;
            if (!Int32.TryParse(ToolLife_TextBox.Text, out result))
            {
                MessageBox.Show("The tool life value must be a number", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                ToolLife_TextBox.Text = m_toolParameter.ToolLife;
                this.ActiveControl = ToolLife_TextBox;
                return;
            }
            else if (int.Parse(ToolLife_TextBox.Text) < 1)
            {
                MessageBox.Show("The tool life value must be a number greater than 1", "Warning");
                ToolLife_TextBox.Text = m_toolParameter.ToolLife;
                this.ActiveControl = ToolLife_TextBox;
                return;
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The material list fixed here includes the "Unknown" entry that SetValues falls back to.
        /// The OK button's own DialogResult is Cancel, and OK_Click sets the form's result to OK
        /// itself.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ToolParameterForm));
            this.ToolPosition_label = new Label();
            this.ToolName_label = new Label();
            this.ToolMaterial_label = new Label();
            this.ToolLife_label = new Label();
            this.ToolChange_label = new Label();
            this.ToolPosition_TextBox = new TextBox();
            this.ToolName_TextBox = new TextBox();
            this.ToolLife_TextBox = new TextBox();
            this.OK = new Button();
            this.Cancel = new Button();
            this.ToolChange_comboBox = new ComboBox();
            this.ToolMaterial_comboBox = new ComboBox();
            this.SuspendLayout();
            // 
            // ToolPosition_label
            // 
            this.ToolPosition_label.AutoSize = true;
            this.ToolPosition_label.Location = new Point(12, 33);
            this.ToolPosition_label.Name = "ToolPosition_label";
            this.ToolPosition_label.Size = new Size(74, 13);
            this.ToolPosition_label.TabIndex = 0;
            this.ToolPosition_label.Text = "Tool Position: ";
            // 
            // ToolName_label
            // 
            this.ToolName_label.AutoSize = true;
            this.ToolName_label.Location = new Point(12, 69);
            this.ToolName_label.Name = "ToolName_label";
            this.ToolName_label.Size = new Size(65, 13);
            this.ToolName_label.TabIndex = 1;
            this.ToolName_label.Text = "Tool Name: ";
            // 
            // ToolMaterial_label
            // 
            this.ToolMaterial_label.AutoSize = true;
            this.ToolMaterial_label.Location = new Point(12, 105);
            this.ToolMaterial_label.Name = "ToolMaterial_label";
            this.ToolMaterial_label.Size = new Size(50, 13);
            this.ToolMaterial_label.TabIndex = 2;
            this.ToolMaterial_label.Text = "Material: ";
            // 
            // ToolLife_label
            // 
            this.ToolLife_label.AutoSize = true;
            this.ToolLife_label.Location = new Point(12, 141);
            this.ToolLife_label.Name = "ToolLife_label";
            this.ToolLife_label.Size = new Size(54, 13);
            this.ToolLife_label.TabIndex = 3;
            this.ToolLife_label.Text = "Tool Life: ";
            // 
            // ToolChange_label
            // 
            this.ToolChange_label.AutoSize = true;
            this.ToolChange_label.Location = new Point(15, 177);
            this.ToolChange_label.Name = "ToolChange_label";
            this.ToolChange_label.Size = new Size(71, 13);
            this.ToolChange_label.TabIndex = 4;
            this.ToolChange_label.Text = "Tool Change:";
            // 
            // ToolPosition_TextBox
            // 
            this.ToolPosition_TextBox.Location = new Point(93, 30);
            this.ToolPosition_TextBox.Name = "ToolPosition_TextBox";
            this.ToolPosition_TextBox.Size = new Size(242, 20);
            this.ToolPosition_TextBox.TabIndex = 5;
            this.ToolPosition_TextBox.KeyPress += new KeyPressEventHandler(this.ToolPosition_TextBox_KeyPress);
            this.ToolPosition_TextBox.Leave += new EventHandler(this.ToolPosition_TextBox_Leave);
            // 
            // ToolName_TextBox
            // 
            this.ToolName_TextBox.Location = new Point(93, 66);
            this.ToolName_TextBox.Name = "ToolName_TextBox";
            this.ToolName_TextBox.Size = new Size(242, 20);
            this.ToolName_TextBox.TabIndex = 6;
            this.ToolName_TextBox.KeyPress += new KeyPressEventHandler(this.ToolName_TextBox_KeyPress);
            // 
            // ToolLife_TextBox
            // 
            this.ToolLife_TextBox.Location = new Point(93, 138);
            this.ToolLife_TextBox.Name = "ToolLife_TextBox";
            this.ToolLife_TextBox.Size = new Size(242, 20);
            this.ToolLife_TextBox.TabIndex = 8;
            this.ToolLife_TextBox.KeyPress += new KeyPressEventHandler(this.ToolLife_TextBox_KeyPress);
            this.ToolLife_TextBox.Leave += new EventHandler(this.ToolLife_TextBox_Leave);
            // 
            // OK
            // 
            this.OK.DialogResult = DialogResult.Cancel;
            this.OK.Location = new Point(179, 210);
            this.OK.Name = "OK";
            this.OK.Size = new Size(75, 22);
            this.OK.TabIndex = 10;
            this.OK.Text = "OK";
            this.OK.UseVisualStyleBackColor = true;
            this.OK.Click += new EventHandler(this.OK_Click);
            // 
            // Cancel
            // 
            this.Cancel.Location = new Point(260, 210);
            this.Cancel.Name = "Cancel";
            this.Cancel.Size = new Size(75, 22);
            this.Cancel.TabIndex = 11;
            this.Cancel.Text = "Cancel";
            this.Cancel.UseVisualStyleBackColor = true;
            this.Cancel.Click += new EventHandler(this.Cancel_Click);
            // 
            // ToolChange_comboBox
            // 
            this.ToolChange_comboBox.FormattingEnabled = true;
            this.ToolChange_comboBox.Location = new Point(93, 174);
            this.ToolChange_comboBox.Name = "ToolChange_comboBox";
            this.ToolChange_comboBox.Size = new Size(121, 21);
            this.ToolChange_comboBox.TabIndex = 12;
            this.ToolChange_comboBox.KeyPress += new KeyPressEventHandler(this.ToolChange_comboBox_KeyPress);
            // 
            // ToolMaterial_comboBox
            // 
            this.ToolMaterial_comboBox.FormattingEnabled = true;
            this.ToolMaterial_comboBox.Items.AddRange(new object[] {
            "Aluminium",
            "Ceramic Peek",
            "Chrome Cobalt",
            "Pmma Composite",
            "Resine Composite",
            "Glass Ceramic",
            "Fiberglass",
            "Gypsum",
            "Polyurethane",
            "Peek",
            "Pmma",
            "Sintering Metal",
            "Titanium",
            "Titanium Grade 2",
            "Titanium Grade 5",
            "Ultimate",
            "Unknown",
            "Vita Enamic",
            "Wax",
            "Wood",
            "Zirconium",
            "Zirconium HIP",
            "Translucent Zirconia"});
            this.ToolMaterial_comboBox.Location = new Point(93, 101);
            this.ToolMaterial_comboBox.Name = "ToolMaterial_comboBox";
            this.ToolMaterial_comboBox.Size = new Size(242, 21);
            this.ToolMaterial_comboBox.TabIndex = 13;
            // 
            // ToolParameterForm
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(347, 237);
            this.Controls.Add(this.ToolMaterial_comboBox);
            this.Controls.Add(this.ToolChange_comboBox);
            this.Controls.Add(this.Cancel);
            this.Controls.Add(this.OK);
            this.Controls.Add(this.ToolLife_TextBox);
            this.Controls.Add(this.ToolName_TextBox);
            this.Controls.Add(this.ToolPosition_TextBox);
            this.Controls.Add(this.ToolChange_label);
            this.Controls.Add(this.ToolLife_label);
            this.Controls.Add(this.ToolMaterial_label);
            this.Controls.Add(this.ToolName_label);
            this.Controls.Add(this.ToolPosition_label);
            this.Cursor = Cursors.Default;
            this.FormBorderStyle = FormBorderStyle.FixedSingle;
            this.Icon = ((Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ToolParameterForm";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Modify Tool";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
