namespace CynoDor
{
   public partial class App
   {
   }
}
