// Namespaces the part's files use whose types now live in the framework (Evdavik.Documents, simulation settings, options).
global using Evdavik.Documents;
global using SimSettings = Evdavik.Framework.Simulation.SimSettings;
