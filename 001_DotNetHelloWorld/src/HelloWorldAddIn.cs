/*
 * Dispatches commands by name: "ShowHelloWorld" shows a greeting dialog, and any other name goes
 * to CallMapBasicSubroutine with its parameters. The method returns true after dispatch, or false
 * after reporting a NotImplementedException.
 */
using System;
using System.Windows;
using CynoDor.RibbonSDK;
using MapInfo.Types;

namespace DotNetHelloWorld
{
   public class HelloWorldAddIn: Addin
   {
       public void HelloWorld()
       {
           MessageBox.Show($"DotNet:{Environment.NewLine}" + "Hello World.", "Hello World", MessageBoxButton.OK, MessageBoxImage.Asterisk);
       }

       public override bool HandleCommand(IMapInfoControl control, string functionName, params string[] parameters)
       {
           try
           {
               switch (functionName)
               {
                   case "ShowHelloWorld":
                       HelloWorld();
                       break;
                   default:
                       // Unrecognised names are not rejected here; they are forwarded unchanged.
                       CallMapBasicSubroutine(functionName, parameters);
                       break;
               }

               return true;
           }
           catch (NotImplementedException ex)
           {
               // Only NotImplementedException is caught; other exceptions propagate out of
               // HandleCommand.
               MessageBox.Show($"Error during execution of [{functionName}]:{Environment.NewLine}{ex.Message}");
           }

           return false;
       }
   }
}
