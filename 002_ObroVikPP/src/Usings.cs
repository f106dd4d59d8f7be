// The PowerPoint files name the framework's types (Log, ConnectionPointConnector,
// AddinModuleWrapper) without using lines for their namespaces.
global using ObroVik.Extensions;
global using ObroVik.MSO;
