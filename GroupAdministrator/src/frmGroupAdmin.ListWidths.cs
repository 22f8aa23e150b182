/*
 * Eight width handlers resize pairs of controls from numeric inputs, one pair per input. Each
 * handler reads its input's Value and, only when it lies from 115 to 500 inclusive, sets the
 * matching list box to that width and its ribbon bar 13 wider. Values outside that range leave
 * both widths unchanged. No handler shares state with another, so they can run in any order, and
 * any exception ends in a message box instead of propagating.
 */
using System;
using System.Windows.Forms;
using Microsoft.Practices.EnterpriseLibrary.Data;
using DevComponents.DotNetBar;
using DevComponents.AdvTree;
using Xceed.Grid;
using Xceed.Grid.Editors;
using Xceed.Editors;
using Xceed.Grid.Collections;
using Xceed.Grid.Processing;

namespace Group_Administrator
{
	/// <summary>
	/// Summary description for frmGroupAdmin.
	/// </summary>
    
	public partial class frmGroupAdmin : Office2007RibbonForm
	{        

        /// <summary>
        /// Sizes lBoxFeatureName and ribBarFeatureName from IntInputFeatureName; the handlers below
        /// repeat this pattern for their own pair.
        /// </summary>
        private void IntInputFeatureName_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                // Both bounds are inclusive: 115 and 500 are applied, while 114 or 501 are ignored
                // and keep the previous widths.
                if (IntInputFeatureName.Value >= 115 && IntInputFeatureName.Value <= 500)
                {
                    lBoxFeatureName.Width = IntInputFeatureName.Value;
                    // The bar is kept 13 wider than the list. For example, a value of 200 gives
                    // the list box 200 and the ribbon bar 213.
                    ribBarFeatureName.Width = IntInputFeatureName.Value + 13;
                }
            }
            catch (Exception ex)
            {
                // The list width is set before the bar width, so if the bar assignment throws, the
                // list keeps its new width. The message is shown with this form as owner and is
                // not rethrown.
                MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Same range and +13 rule for lBoxFeatureGroup and ribBarFeatureGroup.
        /// </summary>
        private void IntInputFeatureGroup_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                if (IntInputFeatureGroup.Value >= 115 && IntInputFeatureGroup.Value <= 500)
                {
                    lBoxFeatureGroup.Width = IntInputFeatureGroup.Value;
                    ribBarFeatureGroup.Width = IntInputFeatureGroup.Value + 13;
                }
            }
            catch (Exception ex)
            {
                MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Same range and +13 rule for lBoxServerName and ribBarServerName.
        /// </summary>
        private void IntInputServerName_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                if (IntInputServerName.Value >= 115 && IntInputServerName.Value <= 500)
                {
                    lBoxServerName.Width = IntInputServerName.Value;
                    ribBarServerName.Width = IntInputServerName.Value + 13;
                }
            }
            catch (Exception ex)
            {
                MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Same range and +13 rule for lBoxServerGroup and ribBarServerGroup.
        /// </summary>
        private void IntInputServerGroup_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                if (IntInputServerGroup.Value >= 115 && IntInputServerGroup.Value <= 500)
                {
                    lBoxServerGroup.Width = IntInputServerGroup.Value;
                    ribBarServerGroup.Width = IntInputServerGroup.Value + 13;
                }
            }
            catch (Exception ex)
            {
                MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Same range and +13 rule for lBoxUserName and ribBarUserName.
        /// </summary>
        private void IntInputUserName_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                if (IntInputUserName.Value >= 115 && IntInputUserName.Value <= 500)
                {
                    lBoxUserName.Width = IntInputUserName.Value;
                    ribBarUserName.Width = IntInputUserName.Value + 13;
                }
            }
            catch (Exception ex)
            {
                MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Same range and +13 rule for lBoxUserGroup and ribBarUserGroup.
        /// </summary>
        private void IntInputUserGroup_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                if (IntInputUserGroup.Value >= 115 && IntInputUserGroup.Value <= 500)
                {
                    lBoxUserGroup.Width = IntInputUserGroup.Value;
                    ribBarUserGroup.Width = IntInputUserGroup.Value + 13;
                }
            }
            catch (Exception ex)
            {
                MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Same range and +13 rule for lBoxHostName and ribBarHostName.
        /// </summary>
        private void IntInputHostName_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                if (IntInputHostName.Value >= 115 && IntInputHostName.Value <= 500)
                {
                    lBoxHostName.Width = IntInputHostName.Value;
                    ribBarHostName.Width = IntInputHostName.Value + 13;
                }
            }
            catch (Exception ex)
            {
                MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }

        /// <summary>
        /// Same range and +13 rule for lBoxHostGroup and ribBarHostGroup.
        /// </summary>
        private void IntInputHostGroup_ValueChanged(object sender, EventArgs e)
        {
            try
            {
                if (IntInputHostGroup.Value >= 115 && IntInputHostGroup.Value <= 500)
                {
                    lBoxHostGroup.Width = IntInputHostGroup.Value;
                    ribBarHostGroup.Width = IntInputHostGroup.Value + 13;
                }
            }
            catch (Exception ex)
            {
                MessageBoxEx.Show(this, ex.Message, "FENROTOR Group Admin", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
        }
    }
}
