/*
 * Maps a routed UI command to a same-named command object on a RadRichTextBox and forwards Execute
 * and CanExecute to it. The command's Name plus the suffix "Command" names a public property on
 * the editor's Commands object. Reflection finds that property once, a static cache shared by
 * every instance keeps it, and each call reads the property's value from the editor it is given. A
 * nested helper builds a CommandBinding whose handlers cast the sender to the editor and call back
 * into these two overloads.
 */
using System.Windows.Input;
using System.Reflection;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class RichTextBoxRoutedCommand : RoutedUICommand
    {
        /// <summary>
        /// Static cache from property name to PropertyInfo, shared by all instances and all
        /// editors.
        /// </summary>
        private static System.Collections.DictionaryHashtable<string, PropertyInfo> cachedProperties = new System.Collections.DictionaryHashtable<string, PropertyInfo>();

        /// <summary>
        /// The name is used as both the display text and the command name, with RichTextBoxCommands
        /// as the owner type.
        /// </summary>
        public RichTextBoxRoutedCommand(string name)
            : base(name, name, typeof(RichTextBoxCommands))
        {
        }

        /// <summary>
        /// Does nothing when no command resolves for this editor.
        /// </summary>
        public void Execute(object parameter, RadRichTextBox radRichTextBox)
        {
            ICommand command = this.ResolveRichTextBoxCommand(radRichTextBox);
            if (command != null)
            {
                command.Execute(parameter);
            }
        }

        /// <summary>
        /// Reports false when no command resolves, so an unknown name disables the command instead
        /// of throwing.
        /// </summary>
        public bool CanExecute(object parameter, RadRichTextBox radRichTextBox)
        {
            ICommand command = this.ResolveRichTextBoxCommand(radRichTextBox);
            if (command != null)
            {
                return command.CanExecute(parameter);
            }
            return false;
        }

        /// <summary>
        /// Returns null when the property is missing, when its value is not an ICommand, or when
        /// its getter throws. Example: a command named "Save" looks for a property called
        /// "SaveCommand".
        /// </summary>
        internal ICommand ResolveRichTextBoxCommand(RadRichTextBox rtb)
        {
            ICommand command = null;
            string propertyName = this.Name + "Command";
            // A null lookup result is treated as a cache miss.
            PropertyInfo memberInfo = cachedProperties[propertyName];
            if (memberInfo == null)
            {
                memberInfo = rtb.Commands.GetType().GetProperty(propertyName);
                // Only properties that were found are cached, so a missing name goes back to
                // reflection on every call.
                if (memberInfo != null)
                {
                    cachedProperties[propertyName] = memberInfo;
                }
            }

            if (memberInfo != null)
            {
                // The getter runs on this editor's Commands instance each time, so one cached
                // PropertyInfo serves every editor. Any exception it throws is swallowed and the
                // method returns null.
                try
                {
                    command = memberInfo.GetGetMethod().Invoke(rtb.Commands, new object[0]) as ICommand;
                }
                catch
                {
                }
            }

            return command;
        }        

        /// <summary>
        /// The sender must be a RadRichTextBox and the event's command a RichTextBoxRoutedCommand,
        /// or the casts in these handlers throw.
        /// </summary>
        private class CommandBindingHelper
        {
            private static void CommandBinding_Executed(object sender, ExecutedRoutedEventArgs e)
            {
                ((RichTextBoxRoutedCommand)e.Command).Execute(e.Parameter, (RadRichTextBox)sender);
            }

            private static void CommandBinding_CanExecute(object sender, CanExecuteRoutedEventArgs e)
            {
                // Stores the resolved command's answer in the event args; it is false when nothing
                // resolves.
                e.CanExecute = ((RichTextBoxRoutedCommand)e.Command).CanExecute(e.Parameter, (RadRichTextBox)sender);
            }

            public static CommandBinding CreateBinding(RoutedCommand command)
            {
                return new CommandBinding(command, CommandBinding_Executed, CommandBinding_CanExecute);
            }
        }
    }
}
