/*
 * Chooses how a collection item is identified in recorded data: by its caption when the caption is
 * non-empty and no other item shares it ignoring case, otherwise by its index in the list.
 */
using System;
using System.Collections;

namespace FensaRex.TestComplete.ThirdPartyControls.InfragisticsControlsSupport
{
  internal class ControlItemsHelper
  {
      public static object GetItemName(object item, IList items_list, 
          string caption_property_name)
      {
          string caption = (string)item.GetType().GetProperty(
              caption_property_name).GetValue(item, null);
          if (caption.Length == 0)
          {
              return items_list.IndexOf(item);
          }
          foreach (object o in items_list)
          {
              // Both captions are lowercased, so "Save" and "save" clash and each item falls back
              // to its index, e.g. 0 and 1.
              if ((o != item) && (((string)o.GetType().GetProperty(
                  caption_property_name).GetValue(o, null)).ToLower() ==
                  caption.ToLower()))
              {
                  return items_list.IndexOf(item);
              }
          }
          return caption;
      }
  }
}
