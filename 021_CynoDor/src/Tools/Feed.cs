/*
 * Holds one message entry with its title, link, description and severity, and maps the severity to
 * the path of an image resource that is packed with the application.
 */
using System;

namespace CynoDor.Tools
{
   public class Feed
   {
      public string ImageSource
      {
         get
         {
            switch (Type)
            {
               case FeedType.Information: return "/CynoDor;component/Images/information.png";
               case FeedType.Warning: return "/CynoDor;component/Images/warning.png";
               case FeedType.Error: return "/CynoDor;component/Images/exclamation.png";
               // Any severity not listed above falls back to the information icon.
               default: return "/CynoDor;component/Images/information.png";
            }
         }
      }
      public string Title { get; set; }
      public FeedType Type { get; set; }
      public string Url { get; set; }
      public string Description { get; set; }
      public enum FeedType { Information, Warning, Error }
   }
}
