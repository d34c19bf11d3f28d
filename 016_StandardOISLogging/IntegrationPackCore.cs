// Stand-in for the host's Pellelix.IntegrationPack.Core namespace: three activities import it and
// use none of its members.
namespace Pellelix.IntegrationPack.Core { }
