/*
 * Builds the navigation tree's root nodes from the AppSetup in the application catalog, or a
 * single RootNode when there is none.
 */
using System;
using Evdavik.Nodes;
using Evdavik.BasicApp;
using Evdavik.AppComposition.Markup;
using System.Linq;
using Evdavik;
using Evdavik.Services;

using System.Threading.Tasks;


namespace StratNav
{
	public class TreeBuilder : Evdavik.BasicApp.TreeBuilder
	{
		public TreeBuilder() : base()
		{ }

		protected override FormNode[] GetRootNode(Evdavik.Documents.IDocument doc)
		{
			var catalog = _CentralServices.Catalog(Central.Instance);
			AppSetup appSetup = catalog.Get<AppSetup>(Evdavik.Aggr.Catalogs.Application);

			if (appSetup == null)
				return new FormNode[] { new Forms.RootNode() };
			
			// One creator serves all nodes and gathers their errors, which are shown once after
			// every node is built.
			var nodeCreator = new BetterNodeCreator(doc);

			Func<Object, Evdavik.Nodes.FormNode> FNC = x => Evdavik.Nodes.FormNode.CreateNode(nodeCreator, (Evdavik.AppComposition.Markup.AppNode)x, Evdavik.Nodes.FormNode.CreationMode.SkipTemplate);

			System.Collections.Generic.List<Task<Evdavik.Nodes.FormNode>> tasks = new System.Collections.Generic.List<Task<Evdavik.Nodes.FormNode>>();
			// start them all
			foreach (var node in appSetup.Nodes)
			{
				// Each node is built by a task on the current synchronization context. Results are
				// read in setup order, so the tree keeps that order, and null results are dropped.
				var task = new Task<Evdavik.Nodes.FormNode>(FNC, node);
				task.Start(TaskScheduler.FromCurrentSynchronizationContext());
				tasks.Add(task);
			}
			var resultlist = new System.Collections.Generic.List<Evdavik.Nodes.FormNode>();
			foreach (var task in tasks)
			{
				task.Wait();
				if (task.Result != null) resultlist.Add(task.Result);
			}

			if (nodeCreator.HasErrors) nodeCreator.ShowError();

			return resultlist.ToArray();
		}
	}
}
