/*
 * Implements IPostHasStation by reading the station from a post element's item type. A station
 * that is empty or only whitespace counts as having none.
 */
using System;
using System.Windows;
using static BraviLia.PeltelinSigns;
using Ex = System.Exception;


namespace BraviLia
{
    public class PostHasStation : IPostHasStation
    {
        public PostHasStation() {  }

        public bool PostHasStationItemTypeValue(object post)
        {
           PostItemType postItem = new PostItemType((Bentley.DgnPlatformNET.Elements.Element) post);

            return postItem.Station.Trim().Length > 0;
        }
    }
}
