/*
 * Pairs a command file with its argument string; the parameterless constructor leaves both null.
 */
namespace ZenlaVia.Core.Model
{
    public class CommandEntity
    {
        public string CommandFile { get; set; }

        public string CommandArgs { get; set; }

        public CommandEntity()
        {
        }

        public CommandEntity(string commandFile, string commandArgs)
        {
            this.CommandFile = commandFile;
            this.CommandArgs = commandArgs;
        }


    }
}
