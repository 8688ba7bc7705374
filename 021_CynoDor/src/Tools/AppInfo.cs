namespace CynoDor.Tools
{
   /// <summary>
   /// One program the starter offers (a tile of the login window): its kind, the file started for it and the item
   /// chosen with it (group collection or InternetCity address).
   /// </summary>
   public class AppInfo
   {
      public AppInfo(AppInfoType type) { Type = type; }

      public AppInfoType Type { get; }

      /// <summary>Project and City run in MapInfo (Project.mbx); the others are programs beside the starter.</summary>
      public string FileName
      {
         get
         {
            switch (Type)
            {
               case AppInfoType.Management: return "CynoDor.Management.exe";
               case AppInfoType.InternetCity: return "CynoDor.InternetCity.exe";
               default: return "Project.mbx";
            }
         }
      }

      public object SelectedItem { get; set; }
   }
}
