/*
 * Runs actions repeatedly on long-running tasks. EnlistTask wraps each action in a loop that
 * invokes it, waits the interval and repeats until the token is cancelled. Execute then starts
 * every enlisted task and blocks until all of them end, so tasks must be enlisted before Execute
 * is called.
 */
using System; 
using System.Collections.Generic; 
using System.Linq; 
using System.Threading; 
using System.Threading.Tasks; 

namespace NorteTor 
{ 
    public class AtlasPeriodicTaskFactory 
    { 
        private List<Task> ListOfTask = new List<Task>(); 
        
        public Task EnlistTask(Action action, Int32 intervalInMilliseconds,CancellationToken cancellationToken)
        {
            // The task body blocks on the async loop with Wait, so the task stays busy for the
            // loop's whole life, and LongRunning asks for a dedicated thread.
            var newTask = new Task(() => PeriodicTaskAction(action, intervalInMilliseconds, cancellationToken).Wait(), cancellationToken, TaskCreationOptions.LongRunning);
            ListOfTask.Add(newTask);
            return newTask;
        }
        
        public void Execute()
        {
            if (ListOfTask.Count!=0)
            {
                foreach (var task in ListOfTask)
                    task.Start();
            
                // Blocks the caller until every enlisted task's loop stops.
                Task.WaitAll(ListOfTask.ToArray()); //Commenting this statement will cause to exit the Shuttle processes
            }
        }
        
        private async Task PeriodicTaskAction(Action wrapperAction, Int32 intervalInMilliseconds, CancellationToken cancelToken = default(CancellationToken)) 
        { 
            // A token already cancelled before the first run ends the loop with an exception
            // instead of a normal return.
            CheckIfCancelled(cancelToken); 
            while (!cancelToken.IsCancellationRequested) 
            { 
                try 
                { 
                    wrapperAction.Invoke(); 
                    // An interval of -1 runs the action only once, since Task.Delay(-1) would
                    // otherwise wait forever.
                    if (intervalInMilliseconds == -1) 
                        break; 
                    // Cancellation ends the wait at once; the exception it throws is caught below.
                    await Task.Delay(intervalInMilliseconds, cancelToken); 
                } 
                catch (Exception) 
                { 
                } 
            } 
        } 
        
        private void CheckIfCancelled(CancellationToken cancellationToken) 
        { 
            cancellationToken.ThrowIfCancellationRequested(); 
        } 
    } 
}
