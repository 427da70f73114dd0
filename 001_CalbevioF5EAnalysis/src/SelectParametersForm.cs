/*
 * Lets the user choose which parameters in a shared ParameterSet are displayed, using a fixed
 * dialog of checkboxes. The constructor keeps the set, builds the controls, then calls
 * UpdateParameters, which labels the two Ext groups and copies each parameter's Displayed flag
 * into its checkbox. After that, each checkbox Click runs UpdateSelected, which writes the new
 * state straight back into the same ParameterSet, so changes apply as they are clicked and there
 * is no cancel path. The dialog has no control box and closes only through Done, which returns OK.
 */
using System;
using System.Windows.Forms;

namespace Calbevio.F5E_Analysis
{
    public partial class SelectParametersForm : Form
    {
        /// <summary>
        /// Held by reference: every click changes this same ParameterSet, so the caller sees the
        /// changes without copying anything back.
        /// </summary>
        private ParameterSet parameters = null;

        public SelectParametersForm( ParameterSet Parameters )
        {
            // Must be set before UpdateParameters runs, which reads it.
            parameters = Parameters;
            // Must run before UpdateParameters, which sets Text, Enabled and Checked on controls
            // that this call creates.
            InitializeComponent();
            UpdateParameters();
        }

        #region UpdateParameters
        /// <summary>
        /// Relabels the Ext checkboxes, disabling any group with no matching parameters, then
        /// pushes each parameter's Displayed flag into the checkbox that represents it.
        /// </summary>
        private void UpdateParameters()
        {
            Parameter param;
            string ExtName1 = "";
            string ExtName2 = "";
            bool HaveExt1 = false;
            bool HaveExt2 = false;

            // With more than 24 parameters, both Ext groups are taken as present, and their names
            // are read from indexes 22 and 25.
            if ( parameters.NumberOfParameters > 24 )
            {
                ExtName1 = parameters[22].LongName;
                ExtName2 = parameters[25].LongName;
                // Drops the first eight characters, which is the length of "Maximum ", "Average "
                // and "Minimum ". For example, "Maximum pH" becomes "pH". A LongName shorter than
                // eight characters makes Substring throw ArgumentOutOfRangeException.
                ExtName1 = ExtName1.Substring( 8, ExtName1.Length - 8 );
                ExtName2 = ExtName2.Substring( 8, ExtName2.Length - 8 );
                HaveExt1 = true;
                HaveExt2 = true;
            }
            else if ( parameters.NumberOfParameters > 21 )
            {
                // With 22 to 24 parameters, only one Ext group exists, and the short name at index
                // 21 tells which. Index 22 supplies its name either way. If neither short name
                // matches, both groups stay inactive.
                if ( parameters[21].ShortName == "MinExt1" )
                {
                    ExtName1 = parameters[22].LongName;
                    ExtName1 = ExtName1.Substring( 8, ExtName1.Length - 8 );
                    HaveExt1 = true;
                }
                else if ( parameters[21].ShortName == "MinExt2" )
                {
                    ExtName2 = parameters[22].LongName;
                    ExtName2 = ExtName2.Substring( 8, ExtName2.Length - 8 );
                    HaveExt2 = true;
                }
            }

            // The Ext labels become "Maximum <name>" and so on. Because these no longer match the
            // designer text, the loop below and UpdateSelected identify Ext parameters by short
            // name instead of by label.
            if ( HaveExt1 )
            {
                cbMaxExt1.Text = "Maximum " + ExtName1;
                cbAveExt1.Text = "Average " + ExtName1;
                cbMinExt1.Text = "Minimum " + ExtName1;
            }
            else
            {
                // A disabled checkbox raises no Click, so an inactive group can never write back
                // through UpdateSelected.
                cbMaxExt1.Text = "Ext1 Inactive";
                cbMaxExt1.Enabled = false;
                cbAveExt1.Text = "Ext1 Inactive";
                cbAveExt1.Enabled = false;
                cbMinExt1.Text = "Ext1 Inactive";
                cbMinExt1.Enabled = false;
            }

            if ( HaveExt2 )
            {
                cbMaxExt2.Text = "Maximum " + ExtName2;
                cbAveExt2.Text = "Average " + ExtName2;
                cbMinExt2.Text = "Minimum " + ExtName2;
            }
            else
            {
                cbMaxExt2.Text = "Ext2 Inactive";
                cbMaxExt2.Enabled = false;
                cbAveExt2.Text = "Ext2 Inactive";
                cbAveExt2.Enabled = false;
                cbMinExt2.Text = "Ext2 Inactive";
                cbMinExt2.Enabled = false;
            }

            // Matching is by exact string equality between LongName and the checkbox label. A
            // parameter whose LongName differs from the label by even one character leaves its
            // checkbox at the designer default, which is unchecked.
            for ( int i = 0; i < parameters.NumberOfParameters; i++ )
            {
                param = parameters[i];

                if ( param.LongName == cbMaxAirTemp.Text )
                    cbMaxAirTemp.Checked = param.Displayed;
                else if ( param.LongName == cbAveAirTemp.Text )
                    cbAveAirTemp.Checked = param.Displayed;
                else if ( param.LongName == cbMinAirTemp.Text )
                    cbMinAirTemp.Checked = param.Displayed;

                else if ( param.LongName == cbMaxAmbTemp.Text )
                    cbMaxAmbTemp.Checked = param.Displayed;
                else if ( param.LongName == cbAveAmbTemp.Text )
                    cbAveAmbTemp.Checked = param.Displayed;
                else if ( param.LongName == cbMinAmbTemp.Text )
                    cbMinAmbTemp.Checked = param.Displayed;

                else if ( param.LongName == cbMaxDew.Text )
                    cbMaxDew.Checked = param.Displayed;
                else if ( param.LongName == cbAveDew.Text )
                    cbAveDew.Checked = param.Displayed;
                else if ( param.LongName == cbMinDew.Text )
                    cbMinDew.Checked = param.Displayed;

                // This starts a second, independent chain. A parameter is tested against both
                // chains, but it can set a checkbox in each only if two labels were identical.
                if ( param.LongName == cbMaxO2.Text )
                    cbMaxO2.Checked = param.Displayed;
                else if ( param.LongName == cbAveO2.Text )
                    cbAveO2.Checked = param.Displayed;
                else if ( param.LongName == cbMinO2.Text )
                    cbMinO2.Checked = param.Displayed;

                else if ( param.LongName == cbMaxBar.Text )
                    cbMaxBar.Checked = param.Displayed;
                else if ( param.LongName == cbAveBar.Text )
                    cbAveBar.Checked = param.Displayed;
                else if ( param.LongName == cbMinBar.Text )
                    cbMinBar.Checked = param.Displayed;

                else if ( param.LongName == cbMaxCO2.Text )
                    cbMaxCO2.Checked = param.Displayed;
                else if ( param.LongName == cbAveCO2.Text )
                    cbAveCO2.Checked = param.Displayed;
                else if ( param.LongName == cbMinCO2.Text )
                    cbMinCO2.Checked = param.Displayed;

                else if ( param.LongName == cbMaxCO.Text )
                    cbMaxCO.Checked = param.Displayed;
                else if ( param.LongName == cbAveCO.Text )
                    cbAveCO.Checked = param.Displayed;
                else if ( param.LongName == cbMinCO.Text )
                    cbMinCO.Checked = param.Displayed;

                // The Ext checkboxes are also reached here by short name. Their relabelled text
                // may equal a LongName and be matched above as well, setting the same checkbox to
                // the same value.
                if ( param.ShortName != "" )
                {
                    if ( param.ShortName == "MaxExt1" )
                        cbMaxExt1.Checked = param.Displayed;
                    else if ( param.ShortName == "AveExt1" )
                        cbAveExt1.Checked = param.Displayed;
                    else if ( param.ShortName == "MinExt1" )
                        cbMinExt1.Checked = param.Displayed;

                    else if ( param.ShortName == "MaxExt2" )
                        cbMaxExt2.Checked = param.Displayed;
                    else if ( param.ShortName == "AveExt2" )
                        cbAveExt2.Checked = param.Displayed;
                    else if ( param.ShortName == "MinExt2" )
                        cbMinExt2.Checked = param.Displayed;
                }
            }
        }
        #endregion

        #region UpdateSelected
        /// <summary>
        /// The designer wires this handler to the Click event of every checkbox. By the time Click
        /// is raised, Checked already holds the toggled state, so the value passed on is the user's
        /// new choice.
        /// </summary>
        private void UpdateSelected( object sender, EventArgs e )
        {
            // Standard checkboxes pass their label text as the key, so the text must stay
            // identical to the parameter's LongName for SetParameterDisplayed to find it.
            if ( sender.Equals( cbMaxAirTemp ) )
                parameters.SetParameterDisplayed( cbMaxAirTemp.Text, cbMaxAirTemp.Checked );
            else if ( sender.Equals( cbAveAirTemp ) )
                parameters.SetParameterDisplayed( cbAveAirTemp.Text, cbAveAirTemp.Checked );
            else if ( sender.Equals( cbMinAirTemp ) )
                parameters.SetParameterDisplayed( cbMinAirTemp.Text, cbMinAirTemp.Checked );

            else if ( sender.Equals( cbMaxAmbTemp ) )
                parameters.SetParameterDisplayed( cbMaxAmbTemp.Text, cbMaxAmbTemp.Checked );
            else if ( sender.Equals( cbAveAmbTemp ) )
                parameters.SetParameterDisplayed( cbAveAmbTemp.Text, cbAveAmbTemp.Checked );
            else if ( sender.Equals( cbMinAmbTemp ) )
                parameters.SetParameterDisplayed( cbMinAmbTemp.Text, cbMinAmbTemp.Checked );

            else if ( sender.Equals( cbMaxDew ) )
                parameters.SetParameterDisplayed( cbMaxDew.Text, cbMaxDew.Checked );
            else if ( sender.Equals( cbAveDew ) )
                parameters.SetParameterDisplayed( cbAveDew.Text, cbAveDew.Checked );
            else if ( sender.Equals( cbMinDew ) )
                parameters.SetParameterDisplayed( cbMinDew.Text, cbMinDew.Checked );

            else if ( sender.Equals( cbMaxO2 ) )
                parameters.SetParameterDisplayed( cbMaxO2.Text, cbMaxO2.Checked );
            else if ( sender.Equals( cbAveO2 ) )
                parameters.SetParameterDisplayed( cbAveO2.Text, cbAveO2.Checked );
            else if ( sender.Equals( cbMinO2 ) )
                parameters.SetParameterDisplayed( cbMinO2.Text, cbMinO2.Checked );

            else if ( sender.Equals( cbMaxBar ) )
                parameters.SetParameterDisplayed( cbMaxBar.Text, cbMaxBar.Checked );
            else if ( sender.Equals( cbAveBar ) )
                parameters.SetParameterDisplayed( cbAveBar.Text, cbAveBar.Checked );
            else if ( sender.Equals( cbMinBar ) )
                parameters.SetParameterDisplayed( cbMinBar.Text, cbMinBar.Checked );

            else if ( sender.Equals( cbMaxCO2 ) )
                parameters.SetParameterDisplayed( cbMaxCO2.Text, cbMaxCO2.Checked );
            else if ( sender.Equals( cbAveCO2 ) )
                parameters.SetParameterDisplayed( cbAveCO2.Text, cbAveCO2.Checked );
            else if ( sender.Equals( cbMinCO2 ) )
                parameters.SetParameterDisplayed( cbMinCO2.Text, cbMinCO2.Checked );

            else if ( sender.Equals( cbMaxCO ) )
                parameters.SetParameterDisplayed( cbMaxCO.Text, cbMaxCO.Checked );
            else if ( sender.Equals( cbAveCO ) )
                parameters.SetParameterDisplayed( cbAveCO.Text, cbAveCO.Checked );
            else if ( sender.Equals( cbMinCO ) )
                parameters.SetParameterDisplayed( cbMinCO.Text, cbMinCO.Checked );

            else if ( sender.Equals( cbMaxExt1 ) )
                parameters.SetShortParameterDisplayed( "MaxExt1", cbMaxExt1.Checked );
            else if ( sender.Equals( cbAveExt1 ) )
                parameters.SetShortParameterDisplayed( "AveExt1", cbAveExt1.Checked );
            else if ( sender.Equals( cbMinExt1 ) )
                parameters.SetShortParameterDisplayed( "MinExt1", cbMinExt1.Checked );

            else if ( sender.Equals( cbMaxExt2 ) )
                parameters.SetShortParameterDisplayed( "MaxExt2", cbMaxExt2.Checked );
            else if ( sender.Equals( cbAveExt2 ) )
                parameters.SetShortParameterDisplayed( "AveExt2", cbAveExt2.Checked );
            else if ( sender.Equals( cbMinExt2 ) )
                parameters.SetShortParameterDisplayed( "MinExt2", cbMinExt2.Checked );
        }
        #endregion

    }
}
