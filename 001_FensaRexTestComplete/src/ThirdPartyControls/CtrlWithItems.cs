using System;

namespace FensaRex.TestComplete.ThirdPartyControls
{
	/// <summary>
	/// Base class for wrappers of controls with items; defines the GetItemName method.
	/// </summary>
    public abstract class CtrlWithItems
    {
        /// <summary>
        /// Get the item text.
        /// </summary>
        /// <param name="index">The index of the item.</param>
        /// <returns>The item name.</returns>
        protected abstract string GetItemText(int index);
        /// <summary>
        /// Get the count of the items.
        /// </summary>
        /// <returns>The count of the items.</returns>
        protected abstract int GetItemCount();

        /// <summary>
        /// Returns the name of the item: its text if it is unique and not empty,
        /// otherwise its index.
        /// </summary>
        public object GetItemName(int index)
        {
            // Example: items "A", "B", "A" give index 0 for item 0, "B" for item 1 and 2 for item
            // 2.
            int count = GetItemCount();
            string text = GetItemText(index);
            // Empty text cannot name the item, so the index is used; null text would throw here.
            if (text.Length == 0)
                return index;
            // Any duplicate caption makes the text ambiguous, so the index is returned instead.
            for (int i = 0; i < count; i ++)
                if (i != index && text == GetItemText(i))
                    return index;
            return text;
        }

        /// <summary>
        /// determines derived instance is derived
        /// from a base class with the specified name, ignores neighboring
        /// assemblies with the same class name
        /// </summary>
        /// <param name="obj">The instance to test.</param>
        /// <param name="typeName">The base type name.</param>
        /// <returns>The matching type, or null if there is none.</returns>
        protected static Type GetBaseType(object obj, string typeName)
        {
            // Compares full names only, walking up through base types; no assembly check is made.
            Type t = obj.GetType();
            do
            {
                if (t.FullName == typeName)
                {
                    return t;
                }
                t = t.BaseType;
            } while (t != null);
            return null;
        }
    }
}
