# make test: builds the stand-ins, the program and the tests, and runs the tests (under a display).
# make run: starts the program with the stand-ins of stubs/.
export LD_LIBRARY_PATH := $(CURDIR)/stubs/lib
export LD_PRELOAD := $(CURDIR)/stubs/lib/libshellopen.so
export PATH := $(CURDIR)/stubs/bin:$(PATH)
export MONO_IOMAP := all
PORT ?= 8642

test:
	$(MAKE) -C stubs/native
	dotnet test tests -clp:ErrorsOnly

run:
	$(MAKE) -C stubs/native
	dotnet build src -clp:ErrorsOnly
	python3 stubs/web/server.py $(PORT) & server=$$!; \
	http_proxy=http://127.0.0.1:$(PORT) mono src/bin/Debug/net48/AntiHacker.exe; \
	kill $$server
