using System;
using System.Reflection;
using System.Collections;
namespace FensaRex.TestComplete.ThirdPartyControls.DevExpressControlsSupport
{
	/// <summary>
    /// Wraps the page collection of a DevExpress tab control.
	/// </summary>
    public class XtraTabControlPagesCollection : CtrlWithItems
    {
        /// <summary>
        /// Creates wrapper object for specified objects, all methods
        /// will return null if the control is null.
        /// </summary>
        public static XtraTabControlPagesCollection CreateInstance(object xtraTabControl)
        {
            // Returns null whenever the control is not an XtraTabControl or its pages are not an
            // IList.
            if (xtraTabControl == null)
            {
                return null;
            }
            // Matched by full name up the base type chain, so subclasses are accepted.
            Type t = GetBaseType(xtraTabControl, "DevExpress.XtraTab.XtraTabControl" );
            if (t == null)
            {
                return null;
            }
            PropertyInfo p_tabPagesProp = t.GetProperty("TabPages");
            if ( p_tabPagesProp == null )
            {
                // control has no Tabs
                return null;
            }
            object p_tabPages = p_tabPagesProp.GetValue(xtraTabControl,null);
            if (p_tabPages == null)
            {
                return null;
            }
            if ( !( p_tabPages is IList ) )
            {
                return null;
            }
            return new XtraTabControlPagesCollection(p_tabPages as IList);
        }

        IList tabPagesCollection = null;

        XtraTabControlPagesCollection(IList tabPagesCollection)
        {
            this.tabPagesCollection = tabPagesCollection;
        }

        /// <summary>
        /// Get the name of the specified page.
        /// </summary>
        /// <param name="page">The page.</param>
        /// <returns>The page caption if it is unique, otherwise the page index.</returns>
        public object GetPageName(object page)
        {
            // An unknown page gives index -1, and GetItemName then indexes the list with -1.
            return GetItemName(tabPagesCollection.IndexOf(page));
        }

        /// <summary>
        /// Returns the caption of the item at the specified index.
        /// </summary>
        /// <param name="index">Index of the page.</param>
        /// <returns>The specified page caption.</returns>
        protected override string GetItemText(int index)
        {
            return GetPageCaption(tabPagesCollection[index]);
        }

        /// <summary>
        /// Returns the number of items in the collection.
        /// </summary>
        protected override int GetItemCount()
        {
            return tabPagesCollection.Count;
        }


        /// <summary>
        /// Returns null when the page or its Text is missing; GetItemName expects a non-null
        /// string.
        /// </summary>
        private string GetPageCaption(object page)
        {
            if (page == null)
            {
                return null;
            }
            Type t = GetBaseType(page, "DevExpress.XtraTab.XtraTabPage");
            if (t == null)
            {
                return null;
            }
            PropertyInfo p_captionProp = t.GetProperty("Text");
            if ( p_captionProp == null )
            {
                return null;
            }
            object p_caption = p_captionProp.GetValue(page,null);
            // Only a string caption counts; any other value gives null.
            if (p_caption is string)
            {
                return p_caption.ToString();
            }
            else
            {
                return null;
            }
        }



    }
}
